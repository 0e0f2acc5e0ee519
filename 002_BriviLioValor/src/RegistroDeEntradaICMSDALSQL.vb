Friend Class RegistroDeEntradaICMSDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim vsb As New System.Text.StringBuilder

        Return vsb.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCfop As Integer = 0, Optional ByVal CdPessoa As Integer = 0, _
                                               Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Byte = 0, _
                                               Optional ByVal NoAno As Integer = 0, Optional ByVal NoDocumentoFiscal As Integer = 0, _
                                               Optional ByVal NoMes As Integer = 0, Optional ByVal TxIcms As Decimal = 0, _
                                               Optional ByVal NoEntrada As Integer = 0) As String

        Dim vsb As New System.Text.StringBuilder

        ' The first twenty-one columns are the register's own stored columns; everything after
        ' Vl_Outras comes from the joins or is computed.
        vsb.AppendLine("SELECT ")
        vsb.AppendLine("       RegistroDeEntradaICMS.Cd_Cfop,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Cd_Pessoa,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Cd_PessoaUsuaria,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Cd_TipoNF,")
        vsb.AppendLine("       RegistroDeEntradaICMS.No_Ano,")
        vsb.AppendLine("       RegistroDeEntradaICMS.No_DocumentoFiscal,")
        vsb.AppendLine("       RegistroDeEntradaICMS.No_Mes,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Tx_Icms,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Ds_ObservacaoUsuario,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Dt_Escrituracao,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Ic_Sincronizado,")
        vsb.AppendLine("       RegistroDeEntradaICMS.No_Entrada,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_BasCalIcmsNF,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_BasCalIcmsSTNF,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_BaseCalculoICMS,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_Contabil,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_Icms,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_IcmsNF,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_IcmsSTNF,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_IsentasOuNaoTributada,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_Outras,")
        vsb.AppendLine("       Pessoa.Cd_CgcCpf,")
        vsb.AppendLine("       UF.Ds_SiglaUF,")
        ' Translates TipoNF.Ds_ModeloNF into a short label, comparing it as text. With no ELSE
        ' branch, any code not listed gives a NULL Ds_Especie. The same CASE is repeated in
        ' _obterSQLSelect, so a new code must be added to both.
        vsb.AppendLine("       Case TipoNF.Ds_ModeloNF When '1'  Then 'NF'")
        vsb.AppendLine("                               When '6'  Then 'NCE'")
        vsb.AppendLine("                               When '21' Then 'NSC'")
        vsb.AppendLine("                               When '4'  Then 'NFP'")
        vsb.AppendLine("                               When '22' Then 'NFT'")
        vsb.AppendLine("                               When '7'  Then 'NST'")
        vsb.AppendLine("                               When '2'  Then 'NFC'")
        vsb.AppendLine("                               When '55' Then 'NFE'")
        vsb.AppendLine("       End As Ds_Especie,")
        vsb.AppendLine("       NotaEntrada.Dt_Emissao,")
        vsb.AppendLine("       NotaEntrada.Ds_Serie As Ds_SerieSubSerie,")
        ' BINARY_CHECKSUM(*) is taken over the whole joined row, not just the register table, so a
        ' change to the note, supplier, state or type row also changes No_CheckSum.
        ' _obterNoCheckSumSQLSelect uses the same FROM and joins, which keeps its value comparable
        ' with this one.
        vsb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        vsb.AppendLine("FROM   RegistroDeEntradaICMS")
        ' All four joins are INNER. A register row appears only when it has a TipoNF row for the
        ' same user and type, a NotaEntrada whose supplier and note number equal its Cd_Pessoa and
        ' No_DocumentoFiscal, and a Pessoa with a UF row; a row lacking any of these is left out.
        vsb.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = RegistroDeEntradaICMS.Cd_PessoaUsuaria")
        vsb.AppendLine("                        And TipoNF.Cd_TipoNF = RegistroDeEntradaICMS.Cd_TipoNF")
        vsb.AppendLine("       INNER JOIN NotaEntrada On NotaEntrada.Cd_PessoaUsuaria = RegistroDeEntradaICMS.Cd_PessoaUsuaria")
        vsb.AppendLine("                             And NotaEntrada.Cd_Fornecedor = RegistroDeEntradaICMS.Cd_Pessoa")
        vsb.AppendLine("                             And NotaEntrada.Cd_TipoNF = RegistroDeEntradaICMS.Cd_TipoNF")
        vsb.AppendLine("                             And NotaEntrada.No_Nota = RegistroDeEntradaICMS.No_DocumentoFiscal")
        vsb.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = RegistroDeEntradaICMS.Cd_Pessoa")
        vsb.AppendLine("       INNER JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")

        ' False until the first condition is written: the first active filter emits WHERE and sets
        ' it, and every later one emits And instead. If no filter is active, the query has no
        ' WHERE clause and returns every joined row. Example: CdPessoa=5, NoMes=3 and TxIcms=-1
        ' give WHERE Cd_Pessoa=@CdPessoa And No_Mes=@NoMes.
        Dim vblnPrimeiro As Boolean

        ' Zero means "no filter" for this and the other integer arguments below, so a code or
        ' number equal to 0 cannot be searched for through this method.
        If CdCfop <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.Cd_Cfop=@CdCfop")

        End If

        If CdPessoa <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.Cd_Pessoa=@CdPessoa")

        End If

        If CdPessoaUsuaria <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        ' CdTipoNF is a Byte, so only the values 1 to 255 can act as a filter.
        If CdTipoNF <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.Cd_TipoNF=@CdTipoNF")

        End If

        If NoAno <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.No_Ano=@NoAno")

        End If

        If NoDocumentoFiscal <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.No_DocumentoFiscal=@NoDocumentoFiscal")

        End If

        If NoMes <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.No_Mes=@NoMes")

        End If

        ' Unlike the other arguments, the value that skips this filter is -1. A rate of 0,
        ' including the optional default, adds a Tx_Icms=@TxIcms condition, so with the parameter
        ' bound to 0 only zero-rate rows come back.
        If TxIcms <> -1 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.Tx_Icms=@TxIcms")

        End If

        ' NoEntrada is matched against the joined NotaEntrada.No_Entrada, not the register's own
        ' No_Entrada column. _obterSQLSelect and the checksum builders have no such filter.
        If NoEntrada <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("NotaEntrada.No_Entrada=@NoEntrada")

        End If

        Return vsb.ToString

    End Function

    ''' <summary>
    ''' Builds the same column list and joins as _consultarSQLSelect, with the same WHERE
    ''' construction but without the NoEntrada filter. The arguments are ByRef yet are only read,
    ''' never assigned, so the caller's variables are not changed; the same holds for
    ''' _existeSQLSelect and _obterNoCheckSumSQLSelect.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdCfop As Integer, ByRef CdPessoa As Integer, _
                                                 ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, _
                                                 ByRef NoAno As Integer, ByRef NoDocumentoFiscal As Integer, _
                                                 ByRef NoMes As Integer, ByRef TxIcms As Decimal) As String

        Dim vsb As New System.Text.StringBuilder

        vsb.AppendLine("SELECT ")
        vsb.AppendLine("       RegistroDeEntradaICMS.Cd_Cfop,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Cd_Pessoa,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Cd_PessoaUsuaria,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Cd_TipoNF,")
        vsb.AppendLine("       RegistroDeEntradaICMS.No_Ano,")
        vsb.AppendLine("       RegistroDeEntradaICMS.No_DocumentoFiscal,")
        vsb.AppendLine("       RegistroDeEntradaICMS.No_Mes,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Tx_Icms,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Ds_ObservacaoUsuario,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Dt_Escrituracao,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Ic_Sincronizado,")
        vsb.AppendLine("       RegistroDeEntradaICMS.No_Entrada,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_BasCalIcmsNF,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_BasCalIcmsSTNF,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_BaseCalculoICMS,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_Contabil,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_Icms,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_IcmsNF,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_IcmsSTNF,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_IsentasOuNaoTributada,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_Outras,")
        vsb.AppendLine("       Pessoa.Cd_CgcCpf,")
        vsb.AppendLine("       UF.Ds_SiglaUF,")
        vsb.AppendLine("       Case TipoNF.Ds_ModeloNF When '1'  Then 'NF'")
        vsb.AppendLine("                               When '6'  Then 'NCE'")
        vsb.AppendLine("                               When '21' Then 'NSC'")
        vsb.AppendLine("                               When '4'  Then 'NFP'")
        vsb.AppendLine("                               When '22' Then 'NFT'")
        vsb.AppendLine("                               When '7'  Then 'NST'")
        vsb.AppendLine("                               When '2'  Then 'NFC'")
        vsb.AppendLine("                               When '55' Then 'NFE'")
        vsb.AppendLine("       End As Ds_Especie,")
        vsb.AppendLine("       NotaEntrada.Dt_Emissao,")
        vsb.AppendLine("       NotaEntrada.Ds_Serie As Ds_SerieSubSerie,")
        vsb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        vsb.AppendLine("FROM   RegistroDeEntradaICMS")
        vsb.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = RegistroDeEntradaICMS.Cd_PessoaUsuaria")
        vsb.AppendLine("                        And TipoNF.Cd_TipoNF = RegistroDeEntradaICMS.Cd_TipoNF")
        vsb.AppendLine("       INNER JOIN NotaEntrada On NotaEntrada.Cd_PessoaUsuaria = RegistroDeEntradaICMS.Cd_PessoaUsuaria")
        vsb.AppendLine("                             And NotaEntrada.Cd_Fornecedor = RegistroDeEntradaICMS.Cd_Pessoa")
        vsb.AppendLine("                             And NotaEntrada.Cd_TipoNF = RegistroDeEntradaICMS.Cd_TipoNF")
        vsb.AppendLine("                             And NotaEntrada.No_Nota = RegistroDeEntradaICMS.No_DocumentoFiscal")
        vsb.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = RegistroDeEntradaICMS.Cd_Pessoa")
        vsb.AppendLine("       INNER JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")

        Dim vblnPrimeiro As Boolean

        If CdCfop <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.Cd_Cfop=@CdCfop")

        End If

        If CdPessoa <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.Cd_Pessoa=@CdPessoa")

        End If

        If CdPessoaUsuaria <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If CdTipoNF <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.Cd_TipoNF=@CdTipoNF")

        End If

        If NoAno <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.No_Ano=@NoAno")

        End If

        If NoDocumentoFiscal <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.No_DocumentoFiscal=@NoDocumentoFiscal")

        End If

        If NoMes <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.No_Mes=@NoMes")

        End If

        ' As in _consultarSQLSelect, -1 is the value that skips the Tx_Icms condition; 0 does not.
        If TxIcms <> -1 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.Tx_Icms=@TxIcms")

        End If

        Return vsb.ToString

    End Function

    ''' <summary>
    ''' Unlike the other selects, this reads only RegistroDeEntradaICMS with no joins. A row is
    ''' therefore found even when its note, type, supplier or state row is absent. The column list
    ''' has no species, series or checksum fields.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCfop As Integer, ByRef CdPessoa As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoAno As Integer, ByRef NoDocumentoFiscal As Integer, ByRef NoMes As Integer, ByRef TxIcms As Decimal) As String


        '-----------------------------------------------
        'Retorna o comando SQL para consultar se o objeto existe
        '-----------------------------------------------

        Dim vsb As New System.Text.StringBuilder

        vsb.AppendLine("SELECT ")
        vsb.AppendLine("       RegistroDeEntradaICMS.Cd_PessoaUsuaria,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Cd_Cfop,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Cd_Pessoa,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Cd_TipoNF,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Ds_ObservacaoUsuario,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Dt_Escrituracao,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Ic_Sincronizado,")
        vsb.AppendLine("       RegistroDeEntradaICMS.No_Ano,")
        vsb.AppendLine("       RegistroDeEntradaICMS.No_DocumentoFiscal,")
        vsb.AppendLine("       RegistroDeEntradaICMS.No_Entrada,")
        vsb.AppendLine("       RegistroDeEntradaICMS.No_Mes,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Tx_Icms,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_BasCalIcmsNF,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_BasCalIcmsSTNF,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_BaseCalculoICMS,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_Contabil,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_Icms,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_IcmsNF,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_IcmsSTNF,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_IsentasOuNaoTributada,")
        vsb.AppendLine("       RegistroDeEntradaICMS.Vl_Outras")
        vsb.AppendLine("FROM   RegistroDeEntradaICMS")

        Dim vblnPrimeiro As Boolean

        ' Same WHERE builder as the other selects: 0 skips an integer filter and -1 skips the
        ' Tx_Icms filter.
        If CdCfop <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.Cd_Cfop=@CdCfop")

        End If

        If CdPessoa <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.Cd_Pessoa=@CdPessoa")

        End If

        If CdPessoaUsuaria <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If CdTipoNF <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.Cd_TipoNF=@CdTipoNF")

        End If

        If NoAno <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.No_Ano=@NoAno")

        End If

        If NoDocumentoFiscal <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.No_DocumentoFiscal=@NoDocumentoFiscal")

        End If

        If NoMes <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.No_Mes=@NoMes")

        End If

        If TxIcms <> -1 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.Tx_Icms=@TxIcms")

        End If


        Return vsb.ToString

    End Function

    ''' <summary>
    ''' Selects only the checksum, over the same joins as _consultarSQLSelect and _obterSQLSelect.
    ''' For a given row, its No_CheckSum equals the one those queries returned as long as no joined
    ''' row has changed since. Filtering follows the same zero and -1 rules.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCfop As Integer, ByRef CdPessoa As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoAno As Integer, ByRef NoDocumentoFiscal As Integer, ByRef NoMes As Integer, ByRef TxIcms As Decimal) As String


        '-----------------------------------------------
        'Retorna o comando SQL para consultar o valor de um checksum de uma linha da tabela 
        '-----------------------------------------------

        Dim vsb As New System.Text.StringBuilder

        vsb.AppendLine("SELECT ")
        vsb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        vsb.AppendLine("FROM   RegistroDeEntradaICMS")
        vsb.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = RegistroDeEntradaICMS.Cd_PessoaUsuaria")
        vsb.AppendLine("                        And TipoNF.Cd_TipoNF = RegistroDeEntradaICMS.Cd_TipoNF")
        vsb.AppendLine("       INNER JOIN NotaEntrada On NotaEntrada.Cd_PessoaUsuaria = RegistroDeEntradaICMS.Cd_PessoaUsuaria")
        vsb.AppendLine("                             And NotaEntrada.Cd_Fornecedor = RegistroDeEntradaICMS.Cd_Pessoa")
        vsb.AppendLine("                             And NotaEntrada.Cd_TipoNF = RegistroDeEntradaICMS.Cd_TipoNF")
        vsb.AppendLine("                             And NotaEntrada.No_Nota = RegistroDeEntradaICMS.No_DocumentoFiscal")
        vsb.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = RegistroDeEntradaICMS.Cd_Pessoa")
        vsb.AppendLine("       INNER JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")

        Dim vblnPrimeiro As Boolean

        If CdCfop <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.Cd_Cfop=@CdCfop")

        End If

        If CdPessoa <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.Cd_Pessoa=@CdPessoa")

        End If

        If CdPessoaUsuaria <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If CdTipoNF <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.Cd_TipoNF=@CdTipoNF")

        End If

        If NoAno <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.No_Ano=@NoAno")

        End If

        If NoDocumentoFiscal <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.No_DocumentoFiscal=@NoDocumentoFiscal")

        End If

        If NoMes <> 0 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.No_Mes=@NoMes")

        End If

        If TxIcms <> -1 Then

            If Not vblnPrimeiro Then

                vsb.AppendLine("WHERE    ")
                vblnPrimeiro = True

            Else

                vsb.AppendLine("         And ")

            End If

            vsb.AppendLine("RegistroDeEntradaICMS.Tx_Icms=@TxIcms")

        End If

        Return vsb.ToString

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim vsb As New System.Text.StringBuilder

        vsb.AppendLine("INSERT INTO RegistroDeEntradaICMS")
        vsb.AppendLine("           (Cd_Cfop")
        vsb.AppendLine("           ,Cd_Pessoa")
        vsb.AppendLine("           ,Cd_PessoaUsuaria")
        vsb.AppendLine("           ,Cd_TipoNF")
        vsb.AppendLine("           ,Ds_ObservacaoUsuario")
        vsb.AppendLine("           ,Dt_Escrituracao")
        vsb.AppendLine("           ,Ic_Sincronizado")
        vsb.AppendLine("           ,No_Ano")
        vsb.AppendLine("           ,No_DocumentoFiscal")
        vsb.AppendLine("           ,No_Entrada")
        vsb.AppendLine("           ,No_Mes")
        vsb.AppendLine("           ,Tx_Icms")
        vsb.AppendLine("           ,Vl_BasCalIcmsNF")
        vsb.AppendLine("           ,Vl_BasCalIcmsSTNF")
        vsb.AppendLine("           ,Vl_BaseCalculoICMS")
        vsb.AppendLine("           ,Vl_Contabil")
        vsb.AppendLine("           ,Vl_Icms")
        vsb.AppendLine("           ,Vl_IcmsNF")
        vsb.AppendLine("           ,Vl_IcmsSTNF")
        vsb.AppendLine("           ,Vl_IsentasOuNaoTributada")
        vsb.AppendLine("           ,Vl_Outras)")
        vsb.AppendLine("VALUES")
        vsb.AppendLine("           (@Cd_Cfop")
        vsb.AppendLine("           ,@Cd_Pessoa")
        vsb.AppendLine("           ,@Cd_PessoaUsuaria")
        vsb.AppendLine("           ,@Cd_TipoNF")
        vsb.AppendLine("           ,@Ds_ObservacaoUsuario")
        vsb.AppendLine("           ,@Dt_Escrituracao")
        vsb.AppendLine("           ,@Ic_Sincronizado")
        vsb.AppendLine("           ,@No_Ano")
        vsb.AppendLine("           ,@No_DocumentoFiscal")
        vsb.AppendLine("           ,@No_Entrada")
        vsb.AppendLine("           ,@No_Mes")
        vsb.AppendLine("           ,@Tx_Icms")
        vsb.AppendLine("           ,@Vl_BasCalIcmsNF")
        vsb.AppendLine("           ,@Vl_BasCalIcmsSTNF")
        vsb.AppendLine("           ,@Vl_BaseCalculoICMS")
        vsb.AppendLine("           ,@Vl_Contabil")
        vsb.AppendLine("           ,@Vl_Icms")
        vsb.AppendLine("           ,@Vl_IcmsNF")
        vsb.AppendLine("           ,@Vl_IcmsSTNF")
        vsb.AppendLine("           ,@Vl_IsentasOuNaoTributada")
        vsb.AppendLine("           ,@Vl_Outras)")

        Return vsb.ToString

    End Function

    ''' <summary>
    ''' Sets only non-key columns; the eight columns in the WHERE clause are never changed. Changing
    ''' the rate or the CFOP of a row therefore needs a delete followed by an insert. A WHERE that
    ''' matches no row updates nothing and raises no error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        '-----------------------------------------------
        'Retorna o comando SQL para alterar a tabela 
        '-----------------------------------------------

        Dim vsb As New System.Text.StringBuilder

        vsb.AppendLine("Update RegistroDeEntradaICMS")
        vsb.AppendLine("SET    Ds_ObservacaoUsuario = @Ds_ObservacaoUsuario")
        vsb.AppendLine("      ,Dt_Escrituracao = @Dt_Escrituracao")
        vsb.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        vsb.AppendLine("      ,No_Entrada = @No_Entrada")
        vsb.AppendLine("      ,Vl_BasCalIcmsNF = @Vl_BasCalIcmsNF")
        vsb.AppendLine("      ,Vl_BasCalIcmsSTNF = @Vl_BasCalIcmsSTNF")
        vsb.AppendLine("      ,Vl_BaseCalculoICMS = @Vl_BaseCalculoICMS")
        vsb.AppendLine("      ,Vl_Contabil = @Vl_Contabil")
        vsb.AppendLine("      ,Vl_Icms = @Vl_Icms")
        vsb.AppendLine("      ,Vl_IcmsNF = @Vl_IcmsNF")
        vsb.AppendLine("      ,Vl_IcmsSTNF = @Vl_IcmsSTNF")
        vsb.AppendLine("      ,Vl_IsentasOuNaoTributada = @Vl_IsentasOuNaoTributada")
        vsb.AppendLine("      ,Vl_Outras = @Vl_Outras")
        vsb.AppendLine("WHERE  Cd_Cfop = @Cd_Cfop")
        vsb.AppendLine("       And Cd_Pessoa = @Cd_Pessoa")
        vsb.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        vsb.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        vsb.AppendLine("       And No_Ano = @No_Ano")
        vsb.AppendLine("       And No_DocumentoFiscal = @No_DocumentoFiscal")
        vsb.AppendLine("       And No_Mes = @No_Mes")
        vsb.AppendLine("       And Tx_Icms = @Tx_Icms")

        Return vsb.ToString

    End Function

    ''' <summary>
    ''' Removes the row identified by the same eight key columns and underscore parameter names used
    ''' by the update and by both per-row checksum commands.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim vsb As New System.Text.StringBuilder

        vsb.AppendLine("DELETE ")
        vsb.AppendLine("FROM   RegistroDeEntradaICMS")
        vsb.AppendLine("WHERE  Cd_Cfop = @Cd_Cfop")
        vsb.AppendLine("       And Cd_Pessoa = @Cd_Pessoa")
        vsb.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        vsb.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        vsb.AppendLine("       And No_Ano = @No_Ano")
        vsb.AppendLine("       And No_DocumentoFiscal = @No_DocumentoFiscal")
        vsb.AppendLine("       And No_Mes = @No_Mes")
        vsb.AppendLine("       And Tx_Icms = @Tx_Icms")

        Return vsb.ToString

    End Function

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM over a fixed string and the thirteen non-key
    ''' columns of one row. The key columns are not part of it, so a change to them is not reflected
    ''' in this value. It has to be rerun after each change to those thirteen columns, or the
    ''' per-row validation will normally report a difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        '-----------------------------------------------
        'Retorna o comando SQL para atualizar o numero de checksum deste registro
        '-----------------------------------------------

        Dim vsb As New System.Text.StringBuilder

        vsb.AppendLine("Update RegistroDeEntradaICMS")
        ' The leading literal is part of the checksum input. It and the column list and order that
        ' follow must stay identical in _selectValidarCheckSumDeRegistroPAFSQL; changing only one
        ' of them makes the two computations disagree.
        vsb.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_ObservacaoUsuario")
        vsb.AppendLine("      ,Dt_Escrituracao")
        vsb.AppendLine("      ,Ic_Sincronizado")
        vsb.AppendLine("      ,No_Entrada")
        vsb.AppendLine("      ,Vl_BasCalIcmsNF")
        vsb.AppendLine("      ,Vl_BasCalIcmsSTNF")
        vsb.AppendLine("      ,Vl_BaseCalculoICMS")
        vsb.AppendLine("      ,Vl_Contabil")
        vsb.AppendLine("      ,Vl_Icms")
        vsb.AppendLine("      ,Vl_IcmsNF")
        vsb.AppendLine("      ,Vl_IcmsSTNF")
        vsb.AppendLine("      ,Vl_IsentasOuNaoTributada")
        vsb.AppendLine("      ,Vl_Outras)")
        vsb.AppendLine("WHERE  Cd_Cfop = @Cd_Cfop")
        vsb.AppendLine("       And Cd_Pessoa = @Cd_Pessoa")
        vsb.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        vsb.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        vsb.AppendLine("       And No_Ano = @No_Ano")
        vsb.AppendLine("       And No_DocumentoFiscal = @No_DocumentoFiscal")
        vsb.AppendLine("       And No_Mes = @No_Mes")
        vsb.AppendLine("       And Tx_Icms = @Tx_Icms")

        Return vsb.ToString

    End Function

    ''' <summary>
    ''' The table-level value is simply the row count of RegistroDeEntradaICMS, written into the
    ''' CheckSumTabela row named for this table. If that row does not exist, the update changes
    ''' nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        '-----------------------------------------------
        'Retorna o comando SQL para atualizar o numero de checksum desta tabela
        '-----------------------------------------------

        Dim vsb As New System.Text.StringBuilder

        vsb.AppendLine("UPDATE CheckSumTabela")
        ' Count(*) is never NULL, so the stored value is the exact row count, which is 0 for an
        ' empty table.
        vsb.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM RegistroDeEntradaICMS)")
        vsb.AppendLine("WHERE  Nm_Tabela = 'RegistroDeEntradaICMS'")

        Return vsb.ToString

    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count as Qt_DiferencaCheckSum. The result is
    ''' 0 when they agree, positive when rows were added since CheckSumTabela was last updated,
    ''' negative when rows were removed, and NULL when the table has no CheckSumTabela row. Example:
    ''' 120 rows against a stored 118 gives 2.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        '-----------------------------------------------
        'Retorna o comando SQL para validar o numero de checksum desta tabela
        '-----------------------------------------------

        Dim vsb As New System.Text.StringBuilder

        vsb.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        vsb.AppendLine("                             FROM   CheckSumTabela")
        vsb.AppendLine("                            WHERE  Nm_Tabela = 'RegistroDeEntradaICMS') As Qt_DiferencaCheckSum")
        vsb.AppendLine("FROM   RegistroDeEntradaICMS")

        Return vsb.ToString

    End Function

    ''' <summary>
    ''' Returns the stored No_ChecksumPAF minus a fresh checksum for the row with the given key. A
    ''' result of 0 means the thirteen columns still hash as they did when
    ''' _selectUpDateCheckSumDeRegistroPAFSQL last ran. No row back means the key was not found, and
    ''' NULL means the stored value is NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        '-----------------------------------------------
        'Retorna o comando SQL para validar se a integridade dos dados para um registro 
        '-----------------------------------------------

        Dim vsb As New System.Text.StringBuilder

        vsb.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ds_ObservacaoUsuario")
        vsb.AppendLine("      ,Dt_Escrituracao")
        vsb.AppendLine("      ,Ic_Sincronizado")
        vsb.AppendLine("      ,No_Entrada")
        vsb.AppendLine("      ,Vl_BasCalIcmsNF")
        vsb.AppendLine("      ,Vl_BasCalIcmsSTNF")
        vsb.AppendLine("      ,Vl_BaseCalculoICMS")
        vsb.AppendLine("      ,Vl_Contabil")
        vsb.AppendLine("      ,Vl_Icms")
        vsb.AppendLine("      ,Vl_IcmsNF")
        vsb.AppendLine("      ,Vl_IcmsSTNF")
        vsb.AppendLine("      ,Vl_IsentasOuNaoTributada")
        vsb.AppendLine("      ,Vl_Outras)")
        vsb.AppendLine("FROM   RegistroDeEntradaICMS")
        vsb.AppendLine("WHERE  Cd_Cfop = @Cd_Cfop")
        vsb.AppendLine("       And Cd_Pessoa = @Cd_Pessoa")
        vsb.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        vsb.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        vsb.AppendLine("       And No_Ano = @No_Ano")
        vsb.AppendLine("       And No_DocumentoFiscal = @No_DocumentoFiscal")
        vsb.AppendLine("       And No_Mes = @No_Mes")
        vsb.AppendLine("       And Tx_Icms = @Tx_Icms")

        Return vsb.ToString

    End Function

    Friend Shared Function _gerarRegistroDeEntradaSQL(ByVal VlValorItemPorOperacao As Decimal) As String

        Dim vsb As New System.Text.StringBuilder

        ' Holds the key and note of each row the entry has before it is rebuilt, so that notes
        ' typed by the user survive the Delete below.
        vsb.AppendLine("CREATE TABLE #RegistroDeEntradaICMSAnterior(")
        vsb.AppendLine("       Cd_PessoaUsuaria int NOT NULL,")
        vsb.AppendLine("       No_Ano int NOT NULL,")
        vsb.AppendLine("       No_Mes int NOT NULL,")
        vsb.AppendLine("       Cd_TipoNF tinyint NOT NULL,")
        vsb.AppendLine("       No_DocumentoFiscal int NOT NULL,")
        vsb.AppendLine("       Cd_Pessoa int NOT NULL,")
        vsb.AppendLine("       Cd_Cfop int NOT NULL,")
        vsb.AppendLine("       Tx_Icms money NOT NULL,")
        vsb.AppendLine("       Ds_ObservacaoUsuario varchar(200) NULL)")
        vsb.AppendLine("")
        ' This capture must run before the Delete further down. After that Delete the old notes
        ' are gone, and the restore step near the end would find nothing to put back.
        vsb.AppendLine("INSERT INTO #RegistroDeEntradaICMSAnterior")
        vsb.AppendLine("SELECT Cd_PessoaUsuaria,")
        vsb.AppendLine("       No_Ano,")
        vsb.AppendLine("       No_Mes,")
        vsb.AppendLine("       Cd_TipoNF,")
        vsb.AppendLine("       No_DocumentoFiscal,")
        vsb.AppendLine("       Cd_Pessoa,")
        vsb.AppendLine("       Cd_Cfop,")
        vsb.AppendLine("       Tx_Icms,")
        vsb.AppendLine("       Ds_ObservacaoUsuario")
        vsb.AppendLine("FROM   RegistroDeEntradaICMS")
        vsb.AppendLine("WHERE  RegistroDeEntradaICMS.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vsb.AppendLine("       And RegistroDeEntradaICMS.No_Entrada = @NoEntrada")
        vsb.AppendLine("")
        ' Working table with one row per note, supplier, CFOP and rate group. Its amount columns
        ' are NOT NULL, so a group whose summed amount comes out NULL makes the insert into it
        ' fail.
        vsb.AppendLine("CREATE TABLE #RegistroDeEntradaICMS(")
        vsb.AppendLine("    Cd_PessoaUsuaria int NOT NULL,")
        vsb.AppendLine("    No_Ano int NOT NULL,")
        vsb.AppendLine("    No_Mes int NOT NULL,")
        vsb.AppendLine("    Cd_TipoNF tinyint NOT NULL,")
        vsb.AppendLine("    No_DocumentoFiscal int NOT NULL,")
        vsb.AppendLine("    Cd_Pessoa int NOT NULL,")
        vsb.AppendLine("    Cd_Cfop int NOT NULL,")
        vsb.AppendLine("    Tx_Icms money NOT NULL,")
        vsb.AppendLine("    Dt_Escrituracao datetime NOT NULL,")
        vsb.AppendLine("    Vl_Contabil money NOT NULL,")
        vsb.AppendLine("    Vl_BaseCalculoICMS money NOT NULL,")
        vsb.AppendLine("    Vl_Icms money NOT NULL,")
        vsb.AppendLine("    Vl_IsentasOuNaoTributada money NOT NULL,")
        vsb.AppendLine("    Vl_Outras money NOT NULL,")
        vsb.AppendLine("    Vl_BasCalIcmsNF money NULL,")
        vsb.AppendLine("    Vl_IcmsNF money NULL,")
        vsb.AppendLine("    Vl_BasCalIcmsSTNF money NULL,")
        vsb.AppendLine("    Vl_IcmsSTNF money NULL,")
        vsb.AppendLine("    Ds_ObservacaoUsuario varchar(200) NULL,")
        vsb.AppendLine("    No_Entrada int NULL)")
        vsb.AppendLine("")
        ' The SELECT fills the temporary table by position, not by alias. No_Nota lands in
        ' No_DocumentoFiscal, Cd_Fornecedor in Cd_Pessoa, Cd_CfopItem in Cd_Cfop, Dt_Entrega in
        ' Dt_Escrituracao, and Vl_Isenta in Vl_IsentasOuNaoTributada, so reordering either list
        ' shifts values into the wrong columns.
        vsb.AppendLine("INSERT INTO #RegistroDeEntradaICMS")
        vsb.AppendLine("SELECT   NotaEntrada.Cd_PessoaUsuaria,")
        ' Year and month come from the delivery date, and the same date is stored as
        ' Dt_Escrituracao, so the register period follows delivery rather than issue.
        vsb.AppendLine("         Year(NotaEntrada.Dt_Entrega) As No_Ano,")
        vsb.AppendLine("         Month(NotaEntrada.Dt_Entrega) As No_Mes,")
        vsb.AppendLine("         NotaEntrada.Cd_TipoNF,")
        vsb.AppendLine("         NotaEntrada.No_Nota,")
        vsb.AppendLine("         NotaEntrada.Cd_Fornecedor,")
        vsb.AppendLine("         ItemNotaEntrada.Cd_CfopItem,")
        vsb.AppendLine("         ItemNotaEntrada.Tx_IcmsRegistroEntrada As Tx_Icms,")
        vsb.AppendLine("         NotaEntrada.Dt_Entrega,")
        ' Per item, the accounting value is the total, minus the absolute discount, the percentage
        ' discount and quantity times the shared general discount, plus ST ICMS, IPI and quantity
        ' times expenses, each term rounded to 2 places. Example: total 100, discount 5, 10%,
        ' quantity 2, shared discount 1.5, ST 4, IPI 6, expenses 0.5 gives 100 - 5 - 10 - 3 + 4 +
        ' 6 + 1 = 93.
        vsb.AppendLine("         Sum(ItemNotaEntrada.Vl_TotalItem - ItemNotaEntrada.Vl_DescontoItem - Round((ItemNotaEntrada.Vl_TotalItem * ItemNotaEntrada.Tx_DescontoItem / 100), 2) - Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_RateioDescontoGeral, 2) + Round(ItemNotaEntrada.Vl_IcmsSTItem, 2) + Round(ItemNotaEntrada.Vl_IpiItem, 2) + Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_Despesas, 2)) As Vl_Contabil,")
        ' The base, exempt and other amounts are taken as already prepared per item in the
        ' *RegistroEntrada columns and are only summed here.
        vsb.AppendLine("         Sum(ItemNotaEntrada.Vl_BaseCalculoICMSRegistroEntrada) As Vl_BaseCalculoIcmsItem,")
        ' ICMS is rounded per item before summing, then the sum is rounded again. Example: two
        ' items with base 0.03 at 17% give 0.01 + 0.01 = 0.02, while rounding the summed base
        ' would give 0.01. For rows with a positive base this value is replaced later by a single
        ' rounding of the final base.
        vsb.AppendLine("         Round(Sum(Round(ItemNotaEntrada.Vl_BaseCalculoICMSRegistroEntrada * ItemNotaEntrada.Tx_IcmsRegistroEntrada / 100,2)),2) As Vl_Icms,")
        vsb.AppendLine("         Sum(ItemNotaEntrada.Vl_IsentasOuNaoTributadaRegistroEntrada) As Vl_Isenta,")
        vsb.AppendLine("         Sum(ItemNotaEntrada.Vl_OutrasRegistroEntrada) As Vl_Outras,")
        vsb.AppendLine("         NotaEntrada.Vl_BasCalIcms As Vl_BasCalIcmsNF,")
        vsb.AppendLine("         NotaEntrada.Vl_Icms As Vl_IcmsNF,")
        vsb.AppendLine("         NotaEntrada.Vl_BasCalIcmsST As Vl_BasCalIcmsSTNF,")
        vsb.AppendLine("         NotaEntrada.Vl_IcmsST As Vl_IcmsSTNF,")
        ' Each note starts as an empty string, not NULL, so the later concatenations of "ICMS="
        ' and "BC-ST=" text produce a value.
        vsb.AppendLine("         '' As Ds_ObservacaoUsuario,")
        vsb.AppendLine("         NotaEntrada.No_Entrada")
        vsb.AppendLine("FROM     NotaEntrada")
        vsb.AppendLine("         INNER JOIN ItemNotaEntrada On ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        vsb.AppendLine("                    And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        ' The inner join to CFOP drops items whose Cd_CfopItem has no CFOP row, so their values
        ' reach neither the totals nor the register.
        vsb.AppendLine("         INNER JOIN CFOP On CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
        vsb.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vsb.AppendLine("         And NotaEntrada.No_Entrada = @NoEntrada")
        ' Notes with Cd_TipoNF 255 produce no register rows. Because the Delete below still runs
        ' for the entry, any rows such an entry had are removed and not replaced.
        vsb.AppendLine("         And NotaEntrada.Cd_TipoNF <> 255")
        ' Groups items into one row per note, supplier, item CFOP and item rate. The note-level
        ' ICMS and ST totals are grouping keys too, so they are copied rather than summed. An
        ' entry whose items use two CFOPs yields two rows, and both carry the whole note's
        ' Vl_IcmsNF.
        vsb.AppendLine("GROUP BY NotaEntrada.Cd_PessoaUsuaria,")
        vsb.AppendLine("         Year(NotaEntrada.Dt_Entrega),")
        vsb.AppendLine("         Month(NotaEntrada.Dt_Entrega),")
        vsb.AppendLine("         NotaEntrada.Cd_TipoNF,")
        vsb.AppendLine("         NotaEntrada.No_Nota,")
        vsb.AppendLine("         NotaEntrada.Cd_Fornecedor,")
        vsb.AppendLine("         ItemNotaEntrada.Cd_CfopItem,")
        vsb.AppendLine("         ItemNotaEntrada.Tx_IcmsRegistroEntrada,")
        vsb.AppendLine("         NotaEntrada.Dt_Entrega,")
        vsb.AppendLine("         NotaEntrada.Vl_BasCalIcms,")
        vsb.AppendLine("         NotaEntrada.Vl_Icms,")
        vsb.AppendLine("         NotaEntrada.Vl_BasCalIcmsST,")
        vsb.AppendLine("         NotaEntrada.Vl_IcmsST,")
        vsb.AppendLine("         NotaEntrada.No_Entrada")
        vsb.AppendLine("")
        ' Removes every current row of the entry, whatever its key, so a row whose CFOP or rate no
        ' longer occurs among the items disappears.
        vsb.AppendLine("Delete")
        vsb.AppendLine("FROM     RegistroDeEntradaICMS")
        vsb.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vsb.AppendLine("         And No_Entrada = @NoEntrada")
        vsb.AppendLine("")
        ' Positional insert with no column list: the selected columns must follow the physical
        ' column order of RegistroDeEntradaICMS through No_BDFezAtualizacao, so any change to the
        ' table's columns needs a matching change here. The temporary rows are already unique on
        ' these grouping columns, so each SUM passes one row through unchanged.
        vsb.AppendLine("INSERT INTO RegistroDeEntradaICMS")
        vsb.AppendLine("SELECT   Cd_PessoaUsuaria,")
        vsb.AppendLine("         No_Ano,")
        vsb.AppendLine("         No_Mes,")
        vsb.AppendLine("         Cd_TipoNF,")
        vsb.AppendLine("         No_DocumentoFiscal,")
        vsb.AppendLine("         Cd_Pessoa,")
        vsb.AppendLine("         Cd_Cfop,")
        vsb.AppendLine("         Tx_Icms,")
        vsb.AppendLine("         Dt_Escrituracao,")
        vsb.AppendLine("         SUM(Vl_Contabil) As Vl_Contabil,")
        vsb.AppendLine("         SUM(Vl_BaseCalculoICMS) As Vl_BaseCalculoICMS,")
        vsb.AppendLine("         SUM(Vl_Icms) As Vl_Icms,")
        vsb.AppendLine("         SUM(Vl_IsentasOuNaoTributada) As Vl_IsentasOuNaoTributada,")
        vsb.AppendLine("         SUM(Vl_Outras) As Vl_Outras,")
        vsb.AppendLine("         Vl_BasCalIcmsNF,")
        vsb.AppendLine("         Vl_IcmsNF,")
        vsb.AppendLine("         Vl_BasCalIcmsSTNF,")
        vsb.AppendLine("         Vl_IcmsSTNF,")
        vsb.AppendLine("         Ds_ObservacaoUsuario,")
        vsb.AppendLine("         No_Entrada,")
        ' New rows start with 0 in No_Atualizacao, Ic_Sincronizado and No_BDFezAtualizacao. A
        ' regenerated entry is therefore marked as not synchronized, whatever its old rows held.
        vsb.AppendLine("         0 As No_Atualizacao,")
        vsb.AppendLine("         0 As Ic_Sincronizado,")
        vsb.AppendLine("         0 As No_BDFezAtualizacao")
        vsb.AppendLine("FROM     #RegistroDeEntradaICMS")
        vsb.AppendLine("GROUP BY Cd_PessoaUsuaria,")
        vsb.AppendLine("         No_Ano,")
        vsb.AppendLine("         No_Mes,")
        vsb.AppendLine("         Cd_TipoNF,")
        vsb.AppendLine("         No_DocumentoFiscal,")
        vsb.AppendLine("         Cd_Pessoa,")
        vsb.AppendLine("         Cd_Cfop,")
        vsb.AppendLine("         Tx_Icms,")
        vsb.AppendLine("         Dt_Escrituracao,")
        vsb.AppendLine("         Vl_BasCalIcmsNF,")
        vsb.AppendLine("         Vl_IcmsNF,")
        vsb.AppendLine("         Vl_BasCalIcmsSTNF,")
        vsb.AppendLine("         Vl_IcmsSTNF,")
        vsb.AppendLine("         Ds_ObservacaoUsuario,")
        vsb.AppendLine("         No_Entrada")
        ' The next three updates move a positive remainder D = Vl_Contabil - base - exempt - other
        ' into one bucket, trying other, then base, then exempt, and only where that bucket is
        ' already above 0. Once an update adds D, D is 0 for that row and later updates skip it.
        ' Example: accounting 93, base 80, exempt 0, other 10 gives D = 3, so other becomes 13. A
        ' negative D, or a row with all three buckets at 0, is left as it is.
        vsb.AppendLine("Update   RegistroDeEntradaICMS")
        vsb.AppendLine("Set      Vl_Outras = Vl_Outras + (Vl_Contabil - Vl_BaseCalculoICMS - Vl_IsentasOuNaoTributada - Vl_Outras)")
        vsb.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vsb.AppendLine("         And No_Entrada = @NoEntrada")
        vsb.AppendLine("         And Vl_Outras > 0")
        vsb.AppendLine("         And (Vl_Contabil - Vl_BaseCalculoICMS - Vl_IsentasOuNaoTributada - Vl_Outras) > 0")
        vsb.AppendLine("")
        ' Applies only to rows whose other amount is not above 0, since the previous update has
        ' already brought D to 0 for the rest. A base raised here also raises the ICMS recomputed
        ' below.
        vsb.AppendLine("Update   RegistroDeEntradaICMS")
        vsb.AppendLine("Set      Vl_BaseCalculoICMS = Vl_BaseCalculoICMS + (Vl_Contabil - Vl_BaseCalculoICMS - Vl_IsentasOuNaoTributada - Vl_Outras)")
        vsb.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vsb.AppendLine("         And No_Entrada = @NoEntrada")
        vsb.AppendLine("         And Vl_BaseCalculoICMS > 0")
        vsb.AppendLine("         And (Vl_Contabil - Vl_BaseCalculoICMS - Vl_IsentasOuNaoTributada - Vl_Outras) > 0")
        vsb.AppendLine("")
        ' Last resort: reaches only rows whose other amount and base are both not above 0.
        vsb.AppendLine("Update   RegistroDeEntradaICMS")
        vsb.AppendLine("Set      Vl_IsentasOuNaoTributada = Vl_IsentasOuNaoTributada + (Vl_Contabil - Vl_BaseCalculoICMS - Vl_IsentasOuNaoTributada - Vl_Outras)")
        vsb.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vsb.AppendLine(" And No_Entrada = @NoEntrada")
        vsb.AppendLine(" And Vl_IsentasOuNaoTributada > 0")
        vsb.AppendLine("         And (Vl_Contabil - Vl_BaseCalculoICMS - Vl_IsentasOuNaoTributada - Vl_Outras) > 0")
        vsb.AppendLine("")
        ' Recomputes ICMS as a single rounding of the final base times the rate, replacing the
        ' per-item sum from the temporary table; for example, base 83 at 18% gives 14.94. Rows
        ' with a base of 0 or less keep the summed value.
        vsb.AppendLine("Update   RegistroDeEntradaICMS")
        vsb.AppendLine("Set      Vl_Icms = Round(Vl_BaseCalculoICMS * Tx_Icms / 100,2)")
        vsb.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vsb.AppendLine(" And No_Entrada = @NoEntrada")
        vsb.AppendLine(" And Vl_BaseCalculoICMS > 0")
        vsb.AppendLine("")

        ' The ICMS note step is included only when the caller passes a positive
        ' VlValorItemPorOperacao.
        If VlValorItemPorOperacao > 0 Then

            ' Appends "ICMS=" and the note's Vl_IcmsNF to rows with no computed ICMS whose note
            ' header shows some. This happens only when the computed ICMS of all rows sharing
            ' user, year, month, type and document number adds up to 0. The subquery does not
            ' compare Cd_Pessoa, so rows of another supplier with the same document number count
            ' toward that sum.
            vsb.AppendLine("Update   RegistroDeEntradaICMS")
            vsb.AppendLine("Set      Ds_ObservacaoUsuario = Ds_ObservacaoUsuario + 'ICMS=' + Convert(Varchar,RegistroDeEntradaICMS.Vl_IcmsNF) + ' '")
            vsb.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
            vsb.AppendLine("And No_Entrada = @NoEntrada")
            vsb.AppendLine("         And Vl_Icms = 0")
            vsb.AppendLine("         And Vl_IcmsNF > 0")
            vsb.AppendLine("         And ((SELECT Sum(RegistroDeEntradaICMS2.Vl_Icms)")
            vsb.AppendLine("               FROM   RegistroDeEntradaICMS As RegistroDeEntradaICMS2")
            vsb.AppendLine("               WHERE  RegistroDeEntradaICMS2.Cd_PessoaUsuaria = RegistroDeEntradaICMS.Cd_PessoaUsuaria")
            vsb.AppendLine("                      And RegistroDeEntradaICMS2.No_Ano = RegistroDeEntradaICMS.No_Ano")
            vsb.AppendLine("                      And RegistroDeEntradaICMS2.No_Mes = RegistroDeEntradaICMS.No_Mes")
            vsb.AppendLine("                      And RegistroDeEntradaICMS2.Cd_TipoNF = RegistroDeEntradaICMS.Cd_TipoNF")
            vsb.AppendLine("                      And RegistroDeEntradaICMS2.No_DocumentoFiscal = RegistroDeEntradaICMS.No_DocumentoFiscal) = 0)")
            vsb.AppendLine("")

        End If

        vsb.AppendLine("")
        ' Appends "BC-ST=" and "ST=" with the note-level ST base and value to every row of the
        ' entry whose note carries ST. A note split over several CFOP rows repeats the same text
        ' on each of them.
        vsb.AppendLine("Update   RegistroDeEntradaICMS")
        vsb.AppendLine("Set      Ds_ObservacaoUsuario = Ds_ObservacaoUsuario + 'BC-ST=' + Convert(Varchar,Vl_BasCalIcmsSTNF) + ' ST=' + Convert(Varchar,Vl_IcmsSTNF) + ' '")
        vsb.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vsb.AppendLine("         And No_Entrada = @NoEntrada")
        vsb.AppendLine("         And Vl_IcmsSTNF > 0")
        ' Sets every row of the entry from the saved copy, matched on all eight key columns. A row
        ' with no saved match, or a NULL saved note, keeps the note built above.
        vsb.AppendLine("Update RegistroDeEntradaICMS")
        ' A saved note that is found replaces the whole generated text, including any "ICMS=" or
        ' "BC-ST=" text appended above. The scalar subquery needs at most one saved row per
        ' eight-column key; several matches make SQL Server raise an error.
        vsb.AppendLine("SET    Ds_ObservacaoUsuario = IsNull((SELECT Ds_ObservacaoUsuario")
        vsb.AppendLine("                               FROM   #RegistroDeEntradaICMSAnterior")
        vsb.AppendLine("                               WHERE  #RegistroDeEntradaICMSAnterior.Cd_PessoaUsuaria = RegistroDeEntradaICMS.Cd_PessoaUsuaria")
        vsb.AppendLine("                                      And #RegistroDeEntradaICMSAnterior.No_Ano       = RegistroDeEntradaICMS.No_Ano")
        vsb.AppendLine("                                      And #RegistroDeEntradaICMSAnterior.No_Mes       = RegistroDeEntradaICMS.No_Mes")
        vsb.AppendLine("                                      And #RegistroDeEntradaICMSAnterior.Cd_TipoNF    = RegistroDeEntradaICMS.Cd_TipoNF")
        vsb.AppendLine("                                      And #RegistroDeEntradaICMSAnterior.No_DocumentoFiscal = RegistroDeEntradaICMS.No_DocumentoFiscal")
        vsb.AppendLine("                                      And #RegistroDeEntradaICMSAnterior.Cd_Pessoa    = RegistroDeEntradaICMS.Cd_Pessoa")
        vsb.AppendLine("                                      And #RegistroDeEntradaICMSAnterior.Cd_Cfop      = RegistroDeEntradaICMS.Cd_Cfop")
        vsb.AppendLine("                                      And #RegistroDeEntradaICMSAnterior.Tx_Icms      = RegistroDeEntradaICMS.Tx_Icms), Ds_ObservacaoUsuario)")
        vsb.AppendLine("WHERE  RegistroDeEntradaICMS.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vsb.AppendLine("       And RegistroDeEntradaICMS.No_Entrada = @NoEntrada")
        vsb.AppendLine("")
        ' Dropping both tables lets the batch run again on the same connection. A temporary table
        ' created in a plain batch lasts for the session, and a second CREATE TABLE would fail on
        ' it. The existence check skips a DROP when the table is absent.
        vsb.AppendLine("If Exists(Select * from Tempdb ..SysObjects Where Name Like '#RegistroDeEntradaICMSAnterior%')")
        vsb.AppendLine("DROP TABLE #RegistroDeEntradaICMSAnterior")
        vsb.AppendLine("")
        vsb.AppendLine("If Exists(Select * from Tempdb ..SysObjects Where Name Like '#RegistroDeEntradaICMS%')")
        vsb.AppendLine("DROP TABLE #RegistroDeEntradaICMS")
        vsb.AppendLine("")

        Return vsb.ToString

    End Function

    Friend Shared Function _obterValorItemPorOperacaoSQL() As String

        Dim vsb As New System.Text.StringBuilder

        ' Per item, the formula is the Vl_Contabil one in _gerarRegistroDeEntradaSQL plus
        ' Round(Vl_FCPSTItem, 2), and each item's value is rounded again before summing. Example:
        ' the item worked there (93) with an FCP ST of 1.20 contributes 94.20.
        vsb.AppendLine("SELECT IsNull(Sum(Round(ItemNotaEntrada.Vl_TotalItem - ItemNotaEntrada.Vl_DescontoItem - Round((ItemNotaEntrada.Vl_TotalItem * ItemNotaEntrada.Tx_DescontoItem / 100), 2) - Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_RateioDescontoGeral, 2) + Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_Despesas, 2) + Round(ItemNotaEntrada.Vl_IcmsSTItem, 2) + Round(ItemNotaEntrada.Vl_FCPSTItem, 2) + Round(ItemNotaEntrada.Vl_IpiItem, 2),2)),0) As Vl_TotalProduto")
        vsb.AppendLine("FROM   ItemNotaEntrada")
        ' The join to NotaEntrada adds no columns; it only drops items whose entry header is
        ' missing.
        vsb.AppendLine("       INNER JOIN NotaEntrada ON NotaEntrada.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        vsb.AppendLine("                  And NotaEntrada.No_Entrada = ItemNotaEntrada.No_Entrada")
        vsb.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        vsb.AppendLine("       And ItemNotaEntrada.No_Entrada = @NoEntrada")
        vsb.AppendLine("       And ItemNotaEntrada.Cd_Operacao = @CdOperacao")

        Return vsb.ToString

    End Function

End Class
