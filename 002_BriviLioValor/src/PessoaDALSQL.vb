' Builds the SQL text for the Pessoa table as plain strings; it opens no connection and runs no
' command. Callers bind the @-named parameters and execute the text. The Select builders add WHERE
' clauses only for the filter arguments that carry a value, while Insert, Update and Delete use
' fixed column lists keyed on Cd_Pessoa. A new-code query reads a sequence value and increments it
' in the same batch. The PAF queries store checksums and counts for one row or the whole table,
' and matching validation queries recompute them so the caller can compare each result with zero.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Entidades
Imports BriviLio.ValorComum
Imports System.Transactions
Imports System.Text

Class PessoaDALSQL

#Region "SQL Select Identificador"
    ''' <summary>
    ''' Returns a two-statement batch: a SELECT that yields the next code for attribute 'Cd_Pessoa',
    ''' then an UPDATE that moves the sequence forward by one. The caller reads the code from the
    ''' first result set.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim stSql As New StringBuilder

        ' The sequence number and Parametro.No_BD are joined as text and then converted back to an
        ' integer. For example, No_Sequencial 57 and No_BD 3 give '57' + '3' = '573', which
        ' returns 573. A long concatenation can go past the integer range, and the Convert then
        ' fails.
        stSql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' The comma join pairs the filtered SequenciadorGeral row with every Parametro row, so the
        ' SELECT returns one row for each row in Parametro.
        stSql.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        stSql.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")

        ' The SELECT runs before this UPDATE, so the code returned is built from the value before
        ' the increment. The stored number moves up by one for each time the batch runs.
        stSql.AppendLine("UPDATE SequenciadorGeral ")
        stSql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        stSql.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")

        Return stSql.ToString
    End Function
#End Region

#Region "SQL Select"
    ''' <summary>
    ''' Builds the full person query with lookup names from the joined tables. It adds one condition
    ''' for each argument that has a value, and the arguments left at their defaults add none. Each
    ''' condition the text contains needs its own parameter bound by the caller, under the names
    ''' shown in the WHERE lines.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoa As Integer = 0,
                                               Optional ByVal CdCgcCpf As String = "",
                                               Optional ByVal CdIEstRg As String = "",
                                               Optional ByVal NmLogradouro As String = "",
                                               Optional ByVal NmLogradouroCob As String = "",
                                               Optional ByVal NmPessoa As String = "",
                                               Optional ByVal CdTelefone As String = "") As String

        Dim stSql As New StringBuilder
        Dim blnTemFiltro As Boolean

        stSql.AppendLine("SELECT ")
        stSql.AppendLine("       Pessoa.Cd_Pessoa,")
        stSql.AppendLine("       Pessoa.Cd_Bairro,")
        stSql.AppendLine("       Pessoa.Cd_BairroCob,")
        stSql.AppendLine("       Pessoa.Cd_CgcCpf,")
        stSql.AppendLine("       Pessoa.Cd_Cidade,")
        stSql.AppendLine("       Pessoa.Cd_CidadeCob,")
        stSql.AppendLine("       Pessoa.Cd_Ep,")
        stSql.AppendLine("       Pessoa.Cd_EpCob,")
        stSql.AppendLine("       Pessoa.Cd_IEstRg,")
        stSql.AppendLine("       Pessoa.Cd_IMunicipal,")
        stSql.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        stSql.AppendLine("       Pessoa.Cd_TipoLogradouroCob,")
        stSql.AppendLine("       Pessoa.Cd_Telefone,")
        stSql.AppendLine("       Pessoa.Cd_UF,")
        stSql.AppendLine("       Pessoa.Cd_UfCob,")
        stSql.AppendLine("       Pessoa.Ds_Complemento,")
        stSql.AppendLine("       Pessoa.Ds_ComplementoCob,")
        stSql.AppendLine("       Pessoa.Dt_FundNasc,")
        stSql.AppendLine("       Pessoa.Dt_Inclusao,")
        stSql.AppendLine("       Pessoa.Fl_IssRetido,")
        stSql.AppendLine("       Pessoa.Ic_Sincronizado,")
        stSql.AppendLine("       Pessoa.Nm_Fantasia,")
        stSql.AppendLine("       Pessoa.Nm_Filiacao,")
        stSql.AppendLine("       Pessoa.Nm_Pessoa,")
        stSql.AppendLine("       Pessoa.No_ChecksumPAF,")
        stSql.AppendLine("       Pessoa.No_Imovel,")
        stSql.AppendLine("       Pessoa.No_ImovelCob,")
        stSql.AppendLine("       Pessoa.No_TipoPessoa,")
        stSql.AppendLine("       Pessoa.Ds_PontoDeReferencia,")
        stSql.AppendLine("       Pessoa.Nm_EMail,")
        stSql.AppendLine("       Pessoa.Im_Pessoa,")
        ' Converts the numeric No_TipoPessoa into a label. A value with no matching When branch,
        ' NULL included, produces an empty string.
        stSql.AppendLine("       Case No_TipoPessoa When 0 Then 'NENHUM' When 1 Then 'FISICA' When 2 Then 'JURIDICA' When 1 Then 'FISICA' When 3 Then 'PRODUTORRURAL' Else '' End As Ds_TipoPessoa,")
        stSql.AppendLine("       UF.Ds_SiglaUF,")
        stSql.AppendLine("       UFCob.Ds_SiglaUF As Ds_SiglaUFCob,")
        stSql.AppendLine("       Cidade.Nm_Cidade,")
        stSql.AppendLine("       CidadeCob.Nm_Cidade As Nm_CidadeCob,")
        stSql.AppendLine("       TipoLogradouro.Nm_TipoLogradouro,")
        stSql.AppendLine("       Pessoa.Nm_Logradouro,")
        stSql.AppendLine("       Pessoa.Nm_LogradouroCob,")
        stSql.AppendLine("       TipoLogradouroCob.Nm_TipoLogradouro As Nm_TipoLogradouroCob,")
        stSql.AppendLine("       Bairro.Nm_Bairro,")
        stSql.AppendLine("       BairroCob.Nm_Bairro As Nm_BairroCob,")
        stSql.AppendLine("       Cliente.Nm_EMailContasPagar As Nm_EMailContasPagar,")
        stSql.AppendLine("       Cliente.Ds_EMail As Ds_EMailCliente,")
        stSql.AppendLine("       Fornecedor.Ds_EMail As Ds_EMailFornecedor,")
        ' The checksum covers every column of the joined row, lookup and Cliente/Fornecedor
        ' columns included. A change in a joined table can therefore change No_CheckSum for a
        ' Pessoa row that was never edited.
        stSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stSql.AppendLine("FROM   Pessoa")
        ' Every join is LEFT, so a person whose UF, city, street type or district code has no
        ' match is still returned, with NULL in the matching name columns.
        stSql.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        stSql.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF =Pessoa.Cd_UFCob")
        stSql.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        stSql.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        stSql.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        stSql.AppendLine("       LEFT JOIN TipoLogradouro As TipoLogradouroCob On TipoLogradouroCob.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouroCob")
        stSql.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        stSql.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")
        ' Cliente and Fornecedor are both matched on Cd_Pessoa, so one person can carry columns
        ' from both, from one of them, or from neither. In the last case those columns are NULL.
        stSql.AppendLine("       LEFT JOIN Cliente On Cliente.Cd_Cliente = Pessoa.Cd_Pessoa")
        stSql.AppendLine("       LEFT JOIN Fornecedor On Fornecedor.Cd_Fornecedor = Pessoa.Cd_Pessoa")

        ' For an Integer, comparing with Nothing is the same as comparing with 0. A code of 0
        ' therefore adds no filter.
        If Not CdPessoa = Nothing Then
            ' blnTemFiltro makes the first condition added open with WHERE and each later one
            ' start with And. The same pattern repeats for every optional filter below.
            If Not blnTemFiltro Then
                stSql.AppendLine("WHERE    ")
                blnTemFiltro = True
            Else
                stSql.AppendLine("         And ")
            End If
            stSql.AppendLine("Pessoa.Cd_Pessoa=@CdPessoa")
        End If

        ' In Visual Basic, a string equal to Nothing also compares equal to String.Empty. Passing
        ' Nothing or "" here therefore skips the exact-match filter. A string made only of spaces
        ' is not trimmed here, so it still adds the filter.
        If Not CdCgcCpf = String.Empty Then
            If Not blnTemFiltro Then
                stSql.AppendLine("WHERE    ")
                blnTemFiltro = True
            Else
                stSql.AppendLine("         And ")
            End If
            stSql.AppendLine("Pessoa.Cd_CgcCpf=@CdCgcCpf")
        End If

        If Not CdIEstRg = String.Empty Then
            If Not blnTemFiltro Then
                stSql.AppendLine("WHERE    ")
                blnTemFiltro = True
            Else
                stSql.AppendLine("         And ")
            End If
            stSql.AppendLine("Pessoa.Cd_IEstRg=@CdIEstRg")
        End If

        ' The three name filters are trimmed before the check, so an argument of only spaces
        ' counts as empty. Because .Trim is called on the argument, passing Nothing for it raises
        ' an exception.
        If Not NmLogradouro.Trim = "" Then
            If Not blnTemFiltro Then
                stSql.AppendLine("WHERE    ")
                blnTemFiltro = True
            Else
                stSql.AppendLine("         And ")
            End If
            ' Only the column is upper-cased. The parameter value must already be in the intended
            ' case, and it must hold its own % wildcards, because this text adds none.
            stSql.AppendLine("Upper(Pessoa.Nm_Logradouro) Like @NmLogradouro")
        End If

        If Not NmLogradouroCob.Trim = "" Then
            If Not blnTemFiltro Then
                stSql.AppendLine("WHERE    ")
                blnTemFiltro = True
            Else
                stSql.AppendLine("         And ")
            End If
            stSql.AppendLine("Upper(Pessoa.Nm_LogradouroCob) Like @NmLogradouroCob")
        End If

        If Not NmPessoa.Trim = "" Then
            If Not blnTemFiltro Then
                stSql.AppendLine("WHERE    ")
                blnTemFiltro = True
            Else
                stSql.AppendLine("         And ")
            End If
            stSql.AppendLine("Upper(Pessoa.Nm_Pessoa) Like @NmPessoa")
        End If

        If Not CdTelefone = "" Then
            If Not blnTemFiltro Then
                stSql.AppendLine("WHERE    ")
                blnTemFiltro = True
            Else
                stSql.AppendLine("         And ")
            End If
            ' The phone filter uses LIKE with no Upper, so any wildcards must come from the bound
            ' @CdTelefone value.
            stSql.AppendLine("Pessoa.Cd_Telefone Like @CdTelefone")
        End If


        Return stSql.ToString
    End Function

    ''' <summary>
    ''' Builds the same query as _consultarSQLSelect, with the same columns and joins, but the only
    ''' filter it supports is the person code.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoa As Integer) As String

        Dim stSql As New StringBuilder
        Dim blnTemFiltro As Boolean

        stSql.AppendLine("SELECT ")
        stSql.AppendLine("       Pessoa.Cd_Pessoa,")
        stSql.AppendLine("       Pessoa.Cd_Bairro,")
        stSql.AppendLine("       Pessoa.Cd_BairroCob,")
        stSql.AppendLine("       Pessoa.Cd_CgcCpf,")
        stSql.AppendLine("       Pessoa.Cd_Cidade,")
        stSql.AppendLine("       Pessoa.Cd_CidadeCob,")
        stSql.AppendLine("       Pessoa.Cd_Ep,")
        stSql.AppendLine("       Pessoa.Cd_EpCob,")
        stSql.AppendLine("       Pessoa.Cd_IEstRg,")
        stSql.AppendLine("       Pessoa.Cd_IMunicipal,")
        stSql.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        stSql.AppendLine("       Pessoa.Cd_TipoLogradouroCob,")
        stSql.AppendLine("       Pessoa.Cd_Telefone,")
        stSql.AppendLine("       Pessoa.Cd_UF,")
        stSql.AppendLine("       Pessoa.Cd_UfCob,")
        stSql.AppendLine("       Pessoa.Ds_Complemento,")
        stSql.AppendLine("       Pessoa.Ds_ComplementoCob,")
        stSql.AppendLine("       Pessoa.Dt_FundNasc,")
        stSql.AppendLine("       Pessoa.Dt_Inclusao,")
        stSql.AppendLine("       Pessoa.Fl_IssRetido,")
        stSql.AppendLine("       Pessoa.Ic_Sincronizado,")
        stSql.AppendLine("       Pessoa.Nm_Fantasia,")
        stSql.AppendLine("       Pessoa.Nm_Filiacao,")
        stSql.AppendLine("       Pessoa.Nm_Pessoa,")
        stSql.AppendLine("       Pessoa.No_ChecksumPAF,")
        stSql.AppendLine("       Pessoa.No_Imovel,")
        stSql.AppendLine("       Pessoa.No_ImovelCob,")
        stSql.AppendLine("       Pessoa.No_TipoPessoa,")
        stSql.AppendLine("       Pessoa.Ds_PontoDeReferencia,")
        stSql.AppendLine("       Pessoa.Nm_EMail,")
        stSql.AppendLine("       Pessoa.Im_Pessoa,")
        stSql.AppendLine("       Case No_TipoPessoa When 0 Then 'NENHUM' When 1 Then 'FISICA' When 2 Then 'JURIDICA' When 1 Then 'FISICA' When 3 Then 'PRODUTORRURAL' Else '' End As Ds_TipoPessoa,")
        stSql.AppendLine("       UF.Ds_SiglaUF,")
        stSql.AppendLine("       UFCob.Ds_SiglaUF As Ds_SiglaUFCob,")
        stSql.AppendLine("       Cidade.Nm_Cidade,")
        stSql.AppendLine("       CidadeCob.Nm_Cidade As Nm_CidadeCob,")
        stSql.AppendLine("       TipoLogradouro.Nm_TipoLogradouro,")
        stSql.AppendLine("       Pessoa.Nm_Logradouro,")
        stSql.AppendLine("       Pessoa.Nm_LogradouroCob,")
        stSql.AppendLine("       TipoLogradouroCob.Nm_TipoLogradouro As Nm_TipoLogradouroCob,")
        stSql.AppendLine("       Bairro.Nm_Bairro,")
        stSql.AppendLine("       BairroCob.Nm_Bairro As Nm_BairroCob,")
        stSql.AppendLine("       Cliente.Nm_EMailContasPagar As Nm_EMailContasPagar,")
        stSql.AppendLine("       Cliente.Ds_EMail As Ds_EMailCliente,")
        stSql.AppendLine("       Fornecedor.Ds_EMail As Ds_EMailFornecedor,")
        stSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stSql.AppendLine("FROM   Pessoa")
        stSql.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        stSql.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF =Pessoa.Cd_UFCob")
        stSql.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        stSql.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        stSql.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        stSql.AppendLine("       LEFT JOIN TipoLogradouro As TipoLogradouroCob On TipoLogradouroCob.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouroCob")
        stSql.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        stSql.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")
        stSql.AppendLine("       LEFT JOIN Cliente On Cliente.Cd_Cliente = Pessoa.Cd_Pessoa")
        stSql.AppendLine("       LEFT JOIN Fornecedor On Fornecedor.Cd_Fornecedor = Pessoa.Cd_Pessoa")

        ' With CdPessoa = 0 no WHERE is added, and the query returns every person.
        If Not CdPessoa = Nothing Then
            If Not blnTemFiltro Then
                stSql.AppendLine("WHERE    ")
                blnTemFiltro = True
            Else
                stSql.AppendLine("         And ")
            End If
            stSql.AppendLine("Pessoa.Cd_Pessoa=@CdPessoa")
        End If

        Return stSql.ToString
    End Function
    ''' <summary>
    ''' Reads only the Pessoa columns, with no joins, no type label and no checksum. It uses the
    ''' same filter rule, so a code of 0 selects all rows.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoa As Integer) As String

        Dim stSql As New StringBuilder
        Dim blnTemFiltro As Boolean

        stSql.AppendLine("SELECT ")
        stSql.AppendLine("       Pessoa.Cd_Pessoa,")
        stSql.AppendLine("       Pessoa.Cd_Bairro,")
        stSql.AppendLine("       Pessoa.Cd_BairroCob,")
        stSql.AppendLine("       Pessoa.Cd_CgcCpf,")
        stSql.AppendLine("       Pessoa.Cd_Cidade,")
        stSql.AppendLine("       Pessoa.Cd_CidadeCob,")
        stSql.AppendLine("       Pessoa.Cd_Ep,")
        stSql.AppendLine("       Pessoa.Cd_EpCob,")
        stSql.AppendLine("       Pessoa.Cd_IEstRg,")
        stSql.AppendLine("       Pessoa.Cd_IMunicipal,")
        stSql.AppendLine("       Pessoa.Cd_Telefone,")
        stSql.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        stSql.AppendLine("       Pessoa.Cd_TipoLogradouroCob,")
        stSql.AppendLine("       Pessoa.Cd_UF,")
        stSql.AppendLine("       Pessoa.Cd_UfCob,")
        stSql.AppendLine("       Pessoa.Ds_Complemento,")
        stSql.AppendLine("       Pessoa.Ds_ComplementoCob,")
        stSql.AppendLine("       Pessoa.Dt_FundNasc,")
        stSql.AppendLine("       Pessoa.Dt_Inclusao,")
        stSql.AppendLine("       Pessoa.Fl_IssRetido,")
        stSql.AppendLine("       Pessoa.Ic_Sincronizado,")
        stSql.AppendLine("       Pessoa.Nm_Fantasia,")
        stSql.AppendLine("       Pessoa.Nm_Filiacao,")
        stSql.AppendLine("       Pessoa.Nm_Logradouro,")
        stSql.AppendLine("       Pessoa.Nm_LogradouroCob,")
        stSql.AppendLine("       Pessoa.Nm_Pessoa,")
        stSql.AppendLine("       Pessoa.No_ChecksumPAF,")
        stSql.AppendLine("       Pessoa.No_Imovel,")
        stSql.AppendLine("       Pessoa.No_ImovelCob,")
        stSql.AppendLine("       Pessoa.No_TipoPessoa,")
        stSql.AppendLine("       Pessoa.Ds_PontoDeReferencia,")
        stSql.AppendLine("       Pessoa.Nm_EMail,")
        stSql.AppendLine("       Pessoa.Im_Pessoa")
        stSql.AppendLine("FROM   Pessoa")

        If Not CdPessoa = Nothing Then
            If Not blnTemFiltro Then
                stSql.AppendLine("WHERE    ")
                blnTemFiltro = True
            Else
                stSql.AppendLine("         And ")
            End If
            stSql.AppendLine("Pessoa.Cd_Pessoa=@CdPessoa")
        End If

        Return stSql.ToString
    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) over the same FROM and joins as _consultarSQLSelect and
    ''' _obterSQLSelect. The value can therefore be compared with the No_CheckSum column read
    ''' earlier through either of them. With a different join list the same row would produce a
    ''' different checksum.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoa As Integer) As String

        Dim stSql As New StringBuilder
        Dim blnTemFiltro As Boolean

        stSql.AppendLine("SELECT ")
        stSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stSql.AppendLine("FROM   Pessoa")
        stSql.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        stSql.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF =Pessoa.Cd_UFCob")
        stSql.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        stSql.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        stSql.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        stSql.AppendLine("       LEFT JOIN TipoLogradouro As TipoLogradouroCob On TipoLogradouroCob.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouroCob")
        stSql.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        stSql.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")
        stSql.AppendLine("       LEFT JOIN Cliente On Cliente.Cd_Cliente = Pessoa.Cd_Pessoa")
        stSql.AppendLine("       LEFT JOIN Fornecedor On Fornecedor.Cd_Fornecedor = Pessoa.Cd_Pessoa")

        If Not CdPessoa = Nothing Then
            If Not blnTemFiltro Then
                stSql.AppendLine("WHERE    ")
                blnTemFiltro = True
            Else
                stSql.AppendLine("         And ")
            End If
            stSql.AppendLine("Pessoa.Cd_Pessoa=@CdPessoa")
        End If

        Return stSql.ToString
    End Function
#End Region

#Region "SQL Insert"
    ''' <summary>
    ''' Inserts one person with an explicit value for every listed column. Each @ parameter must be
    ''' bound, and a parameter left unbound makes execution fail.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim stSql As New StringBuilder


        stSql.AppendLine("INSERT INTO Pessoa")
        stSql.AppendLine("           (Cd_Bairro")
        stSql.AppendLine("           ,Cd_BairroCob")
        stSql.AppendLine("           ,Cd_CgcCpf")
        stSql.AppendLine("           ,Cd_Cidade")
        stSql.AppendLine("           ,Cd_CidadeCob")
        stSql.AppendLine("           ,Cd_Ep")
        stSql.AppendLine("           ,Cd_EpCob")
        stSql.AppendLine("           ,Cd_IEstRg")
        stSql.AppendLine("           ,Cd_IMunicipal")
        ' Cd_Pessoa comes in as a parameter rather than from the database at insert time. The
        ' identifier batch above is the query shown here that produces a value for attribute
        ' 'Cd_Pessoa'.
        stSql.AppendLine("           ,Cd_Pessoa")
        stSql.AppendLine("           ,Cd_Telefone")
        stSql.AppendLine("           ,Cd_TipoLogradouro")
        stSql.AppendLine("           ,Cd_TipoLogradouroCob")
        stSql.AppendLine("           ,Cd_UF")
        stSql.AppendLine("           ,Cd_UfCob")
        stSql.AppendLine("           ,Ds_Complemento")
        stSql.AppendLine("           ,Ds_ComplementoCob")
        stSql.AppendLine("           ,Dt_FundNasc")
        stSql.AppendLine("           ,Dt_Inclusao")
        stSql.AppendLine("           ,Fl_IssRetido")
        stSql.AppendLine("           ,Ic_Sincronizado")
        stSql.AppendLine("           ,Nm_Fantasia")
        stSql.AppendLine("           ,Nm_Filiacao")
        stSql.AppendLine("           ,Nm_Logradouro")
        stSql.AppendLine("           ,Nm_LogradouroCob")
        stSql.AppendLine("           ,Nm_Pessoa")
        stSql.AppendLine("           ,No_ChecksumPAF")
        stSql.AppendLine("           ,No_Imovel")
        stSql.AppendLine("           ,No_ImovelCob")
        stSql.AppendLine("           ,No_TipoPessoa")
        stSql.AppendLine("           ,Ds_PontoDeReferencia")
        stSql.AppendLine("           ,Nm_EMail")
        stSql.AppendLine("           ,Im_Pessoa)")
        stSql.AppendLine("VALUES")
        stSql.AppendLine("           (@Cd_Bairro")
        stSql.AppendLine("           ,@Cd_BairroCob")
        stSql.AppendLine("           ,@Cd_CgcCpf")
        stSql.AppendLine("           ,@Cd_Cidade")
        stSql.AppendLine("           ,@Cd_CidadeCob")
        stSql.AppendLine("           ,@Cd_Ep")
        stSql.AppendLine("           ,@Cd_EpCob")
        stSql.AppendLine("           ,@Cd_IEstRg")
        stSql.AppendLine("           ,@Cd_IMunicipal")
        stSql.AppendLine("           ,@Cd_Pessoa")
        stSql.AppendLine("           ,@Cd_Telefone")
        stSql.AppendLine("           ,@Cd_TipoLogradouro")
        stSql.AppendLine("           ,@Cd_TipoLogradouroCob")
        stSql.AppendLine("           ,@Cd_UF")
        stSql.AppendLine("           ,@Cd_UfCob")
        stSql.AppendLine("           ,@Ds_Complemento")
        stSql.AppendLine("           ,@Ds_ComplementoCob")
        stSql.AppendLine("           ,@Dt_FundNasc")
        stSql.AppendLine("           ,@Dt_Inclusao")
        stSql.AppendLine("           ,@Fl_IssRetido")
        stSql.AppendLine("           ,@Ic_Sincronizado")
        stSql.AppendLine("           ,@Nm_Fantasia")
        stSql.AppendLine("           ,@Nm_Filiacao")
        stSql.AppendLine("           ,@Nm_Logradouro")
        stSql.AppendLine("           ,@Nm_LogradouroCob")
        stSql.AppendLine("           ,@Nm_Pessoa")
        stSql.AppendLine("           ,@No_ChecksumPAF")
        stSql.AppendLine("           ,@No_Imovel")
        stSql.AppendLine("           ,@No_ImovelCob")
        stSql.AppendLine("           ,@No_TipoPessoa")
        stSql.AppendLine("           ,@Ds_PontoDeReferencia")
        stSql.AppendLine("           ,@Nm_EMail")
        stSql.AppendLine("           ,@Im_Pessoa)")

        Return stSql.ToString
    End Function
#End Region

#Region "SQL Update"
    ''' <summary>
    ''' Overwrites every column except the key with the bound values. A caller that changes one
    ''' field must still bind the current values of all the other fields, or they are replaced.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim stSql As New StringBuilder


        stSql.AppendLine("Update Pessoa")
        stSql.AppendLine("SET    Cd_Bairro = @Cd_Bairro")
        stSql.AppendLine("      ,Cd_BairroCob = @Cd_BairroCob")
        stSql.AppendLine("      ,Cd_CgcCpf = @Cd_CgcCpf")
        stSql.AppendLine("      ,Cd_Cidade = @Cd_Cidade")
        stSql.AppendLine("      ,Cd_CidadeCob = @Cd_CidadeCob")
        stSql.AppendLine("      ,Cd_Ep = @Cd_Ep")
        stSql.AppendLine("      ,Cd_EpCob = @Cd_EpCob")
        stSql.AppendLine("      ,Cd_IEstRg = @Cd_IEstRg")
        stSql.AppendLine("      ,Cd_IMunicipal = @Cd_IMunicipal")
        stSql.AppendLine("      ,Cd_Telefone = @Cd_Telefone")
        stSql.AppendLine("      ,Cd_TipoLogradouro = @Cd_TipoLogradouro")
        stSql.AppendLine("      ,Cd_TipoLogradouroCob = @Cd_TipoLogradouroCob")
        stSql.AppendLine("      ,Cd_UF = @Cd_UF")
        stSql.AppendLine("      ,Cd_UfCob = @Cd_UfCob")
        stSql.AppendLine("      ,Ds_Complemento = @Ds_Complemento")
        stSql.AppendLine("      ,Ds_ComplementoCob = @Ds_ComplementoCob")
        stSql.AppendLine("      ,Dt_FundNasc = @Dt_FundNasc")
        ' Dt_Inclusao and No_ChecksumPAF are also set from parameters, so their stored values are
        ' kept only if the caller passes them back unchanged.
        stSql.AppendLine("      ,Dt_Inclusao = @Dt_Inclusao")
        stSql.AppendLine("      ,Fl_IssRetido = @Fl_IssRetido")
        stSql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        stSql.AppendLine("      ,Nm_Fantasia = @Nm_Fantasia")
        stSql.AppendLine("      ,Nm_Filiacao = @Nm_Filiacao")
        stSql.AppendLine("      ,Nm_Logradouro = @Nm_Logradouro")
        stSql.AppendLine("      ,Nm_LogradouroCob = @Nm_LogradouroCob")
        stSql.AppendLine("      ,Nm_Pessoa = @Nm_Pessoa")
        stSql.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        stSql.AppendLine("      ,No_Imovel = @No_Imovel")
        stSql.AppendLine("      ,No_ImovelCob = @No_ImovelCob")
        stSql.AppendLine("      ,No_TipoPessoa = @No_TipoPessoa")
        stSql.AppendLine("      ,Ds_PontoDeReferencia =@Ds_PontoDeReferencia")
        stSql.AppendLine("      ,Nm_EMail =@Nm_EMail")
        stSql.AppendLine("      ,Im_Pessoa =@Im_Pessoa")
        ' The key is matched on @Cd_Pessoa. When no row has that code, nothing changes and no
        ' error is raised.
        stSql.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")

        Return stSql.ToString
    End Function
#End Region

#Region "SQL Delete"
    Friend Shared Function _consultarSQLDelete() As String

        Dim stSql As New StringBuilder

        stSql.AppendLine("DELETE ")
        stSql.AppendLine("FROM   Pessoa")
        stSql.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")

        Return stSql.ToString
    End Function
#End Region

#Region "SQL Selects customizados"
    Friend Shared Function SelectCnpjOuCPF(ByVal CdPessoa As Integer) As String

        Dim stSql As New StringBuilder

        stSql.AppendLine("Select Cd_CgcCpf")
        stSql.AppendLine("From   Pessoa")
        stSql.AppendLine("Where  Cd_Pessoa = @CdPessoa")

        Return stSql.ToString
    End Function
#End Region

#Region "SQL PAF CheckSumPAF"
    ''' <summary>
    ''' Stores in No_CheckSumPAF a checksum computed from the current document, registration and
    ''' name columns of one row. The later validation recomputes the same expression and compares it
    ''' with this stored value.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim stSql As New StringBuilder
        stSql.AppendLine("Update Pessoa")
        ' The fixed literal passed as the first argument is part of the checksum. The same
        ' literal, with the same column order, must appear in
        ' _selectValidarCheckSumDeRegistroPAFSQL, or no row will validate.
        stSql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_CgcCpf, Cd_IEstRg, Cd_IMunicipal, Nm_Pessoa)")
        stSql.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")

        Return stSql.ToString

    End Function

    ''' <summary>
    ''' Stores the current Pessoa row count in the CheckSumTabela row named 'Pessoa'. If that row
    ''' does not exist, the UPDATE affects nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim stSql As New StringBuilder
        stSql.AppendLine("UPDATE CheckSumTabela")
        ' The stored table value is the row count, not a hash. For example, 120 persons store 120.
        stSql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(Cd_Pessoa),0) FROM Pessoa)")
        stSql.AppendLine("WHERE  Nm_Tabela = 'Pessoa'")

        Return stSql.ToString
    End Function

    ''' <summary>
    ''' Returns one value: the current row count minus the count stored by
    ''' _selectUpDateCheckSumDeTabelaPAFSQL. Zero means the two match.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim stSql As New StringBuilder
        ' For example, 120 rows against a stored 118 gives 2, and 118 rows against a stored 120
        ' gives -2. When the 'Pessoa' row is missing from CheckSumTabela, IsNull turns it into 0
        ' and the result equals the row count.
        stSql.AppendLine("SELECT ABS(IsNull(Count(Cd_Pessoa),0)) - ABS(IsNull((SELECT CheckSumTabela.No_CheckSum")
        stSql.AppendLine("                                                     FROM   CheckSumTabela")
        stSql.AppendLine("                                                     WHERE  CheckSumTabela.Nm_Tabela = 'Pessoa'),0)) As Qt_DiferencaCheckSum")
        stSql.AppendLine("FROM Pessoa")

        Return stSql.ToString

    End Function
    ''' <summary>
    ''' Recomputes one row's PAF checksum and subtracts it from the stored No_ChecksumPAF. Zero
    ''' means the row still matches what was last stamped.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim stSql As New StringBuilder
        ' Both sides pass through ABS before the subtraction. For example, stored 5000 and
        ' recomputed 5000 give 0, and stored -5000 and recomputed 5000 also give 0. A row that was
        ' never stamped has NULL, which IsNull turns into 0, so the result is minus the absolute
        ' recomputed checksum. When no row matches @Cd_Pessoa, no row is returned.
        stSql.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca',Cd_CgcCpf, Cd_IEstRg, Cd_IMunicipal, Nm_Pessoa)) As Qt_DiferencaCheckSum")
        stSql.AppendLine("FROM   Pessoa")
        stSql.AppendLine("WHERE  Cd_Pessoa =@Cd_Pessoa")

        Return stSql.ToString

    End Function
#End Region

End Class
