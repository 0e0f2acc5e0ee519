' Builds the SQL Server command texts for reading, inserting, updating and deleting rows of the
' TipoNF table, plus the statements that stamp and check its integrity values. Every function is
' Shared, keeps no state between calls and returns a new string built line by line with
' AppendLine; none of them opens a connection or binds values. The caller supplies the named
' parameters, which differ by statement: the selects use @CdPessoaUsuaria and @CdTipoNF, while
' insert, update, delete and the PAF statements use @Cd_PessoaUsuaria, @Cd_TipoNF and the other
' @column names. Each PAF stamping update has a validating select that recomputes the same
' expression, so the pair must keep identical column lists.
Imports System.Text


Friend Class TipoNFDALSQL
    ''' <summary>
    ''' FunÃ§Ã£o que retorna a consulta SQL a ser executada em determinada
    ''' base de dados, prÃ© selecionada em tempo de execuÃ§Ã£o do aplicativo.
    ''' Esse recurso permite a implementaÃ§Ã£o de vÃ¡rios SGDB.
    ''' </summary>
    ''' <returns>String com o SQL correspondente ao SGDB selecionado para
    ''' a execuÃ§Ã£o do sistema.</returns>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim strCommandText As StringBuilder = New StringBuilder()



        Return strCommandText.ToString
    End Function

    ''' <summary>
    ''' Builds the list query with up to four optional filters, each skipped while it holds its
    ''' default: 0 for the two codes and -1 for the two availability flags. Because 0 means "no
    ''' filter", a CdTipoNF of 0 can never be filtered on. The Byte type limits CdTipoNF to 0
    ''' through 255.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect( _
                             Optional ByVal CdPessoaUsuaria As Integer = 0 _
                           , Optional ByVal CdTipoNF As Byte = 0 _
                           , Optional ByVal IcDisponivelNaSaida As Integer = -1 _
                           , Optional ByVal IcDisponivelNaEntrada As Integer = -1) As String

        Dim strCommandText As StringBuilder = New StringBuilder()
        ' Starts False and turns True once the WHERE keyword is written, so the first active
        ' filter opens the clause and each later one is joined with And.
        Dim blnJaCondicionou As Boolean

        ' The column order of this select list is what readers of the result see, and the two CASE
        ' labels and the checksum come last; adding a column before the CASE lines keeps the
        ' trailing comma pattern intact.
        strCommandText.AppendLine("SELECT ")
        strCommandText.AppendLine("       TipoNF.Cd_PessoaUsuaria,")
        strCommandText.AppendLine("       TipoNF.Cd_TipoNF,")
        strCommandText.AppendLine("       TipoNF.Cd_SubSerie,")
        strCommandText.AppendLine("       TipoNF.Ds_ModeloNF,")
        strCommandText.AppendLine("       TipoNF.Ds_Serie,")
        strCommandText.AppendLine("       TipoNF.Ds_TipoNF,")
        strCommandText.AppendLine("       TipoNF.Ic_DisponivelNaEntrada,")
        strCommandText.AppendLine("       TipoNF.Ic_DisponivelNaSaida,")
        strCommandText.AppendLine("       TipoNF.Ic_ObrigatorioDigPessoa,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirBonificacaoDoacaoBrinde,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirCompra,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirDevolucaoComodato,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirDevolucaoCompra,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirDevolucaoDemonstracao,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirDevolucaoGarantia,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirNotaDeCupom,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirOutrasSaida,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirPerdaRouboOuDeterioracao,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirReclamacaoGarantia,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirRemessaConserto,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirTransferenciaEntreFiliais,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirVendaAntecipada,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirVendaComercializacao,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirVendaImobilizado,")
        strCommandText.AppendLine("       TipoNF.Ic_Sincronizado,")
        strCommandText.AppendLine("       TipoNF.Ic_Utilizado,")
        strCommandText.AppendLine("       TipoNF.No_Atualizacao,")
        strCommandText.AppendLine("       TipoNF.No_BDFezAtualizacao,")
        strCommandText.AppendLine("       TipoNF.No_LayOutNF,")
        strCommandText.AppendLine("       TipoNF.No_Sequencial,")
        strCommandText.AppendLine("       TipoNF.Tp_Emissao,")
        strCommandText.AppendLine("       TipoNF.Tp_Numeracao,")
        ' Turns the numeric emission type into a text label: 1, 2, 3 and 21 each map to their own
        ' literal, and any other value, for example 4 or NULL, yields an empty string rather than
        ' NULL.
        strCommandText.AppendLine("       Case Tp_Emissao When 1 Then 'MANUSCRITA' When 2 Then 'IMPRESSORA MATRICIAL' When 3 Then 'IMPRESSORA LASER OU JATO NFE' When 21 Then 'NÃO EXISTE IMPRESSÃO' Else '' End As Ds_TipoEmissaoNFE,")
        ' Same mapping for the numbering type: 1 and 2 get labels and everything else becomes an
        ' empty string, so the column is never NULL.
        strCommandText.AppendLine("       Case Tp_Numeracao When 1 Then 'INFORMADA PELO USUARIO' When 2 Then 'CONTROLADA PELO SISTEMA' Else '' End As Ds_TipoControleNumeracaoNF,")
        ' BINARY_CHECKSUM(*) hashes every column of the TipoNF row, including columns not listed
        ' above. Any change to a stored value generally changes No_CheckSum, which is why the same
        ' expression is also returned on its own by _obterNoCheckSumSQLSelect. This line has no
        ' trailing comma because it closes the select list.
        strCommandText.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' With all arguments at their defaults nothing is appended after this line, so the query
        ' returns every row of the table.
        strCommandText.AppendLine("FROM   TipoNF")

        ' Worked trace: CdPessoaUsuaria = 5, CdTipoNF = 0 and IcDisponivelNaSaida = 1 produce
        ' "WHERE", the Cd_PessoaUsuaria condition, "And" and the Ic_DisponivelNaSaida condition,
        ' each on its own line. The parameter name written here is @CdPessoaUsuaria without an
        ' underscore, and the caller must bind exactly that name.
        If CdPessoaUsuaria <> 0 Then
            If Not blnJaCondicionou Then
                strCommandText.AppendLine("WHERE    ")
                blnJaCondicionou = True
            Else
                strCommandText.AppendLine("         And ")
            End If
            strCommandText.AppendLine("TipoNF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' Applied only for a non-zero code, and joined with And when the user filter already
        ' opened the WHERE clause.
        If CdTipoNF <> 0 Then
            If Not blnJaCondicionou Then
                strCommandText.AppendLine("WHERE    ")
                blnJaCondicionou = True
            Else
                strCommandText.AppendLine("         And ")
            End If
            strCommandText.AppendLine("TipoNF.Cd_TipoNF=@CdTipoNF")
        End If
        ' The flag filters compare with -1 rather than 0, so passing 0 still filters for rows
        ' whose flag is 0; only -1 means the filter is ignored.
        If IcDisponivelNaSaida <> -1 Then
            If Not blnJaCondicionou Then
                strCommandText.AppendLine("WHERE    ")
                blnJaCondicionou = True
            Else
                strCommandText.AppendLine("         And ")
            End If
            strCommandText.AppendLine("TipoNF.Ic_DisponivelNaSaida=@IcDisponivelNaSaida")
        End If
        ' Last optional filter; it follows the same WHERE-or-And rule, so any mix of the four
        ' filters yields a valid clause.
        If IcDisponivelNaEntrada <> -1 Then
            If Not blnJaCondicionou Then
                strCommandText.AppendLine("WHERE    ")
                blnJaCondicionou = True
            Else
                strCommandText.AppendLine("         And ")
            End If
            strCommandText.AppendLine("TipoNF.Ic_DisponivelNaEntrada=@IcDisponivelNaEntrada")
        End If
        ' The WHERE keyword and each condition sit on separate lines. SQL treats these line breaks
        ' as ordinary whitespace.
        Return strCommandText.ToString
    End Function

    ''' <summary>
    ''' Returns the same select list as _consultarSQLSelect, filtered only by the two key codes.
    ''' Passing both keys narrows the result to one row, while zeros drop the matching condition,
    ''' and both zeros return the whole table. The ByRef arguments are only read here.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer _
                           , ByRef CdTipoNF As Byte) As String

        Dim strCommandText As StringBuilder = New StringBuilder()
        ' Plays the same role as in _consultarSQLSelect: it decides between WHERE and And for the
        ' key conditions that follow.
        Dim blnJaCondicionou As Boolean

        strCommandText.AppendLine("SELECT ")
        strCommandText.AppendLine("       TipoNF.Cd_PessoaUsuaria,")
        strCommandText.AppendLine("       TipoNF.Cd_TipoNF,")
        strCommandText.AppendLine("       TipoNF.Cd_SubSerie,")
        strCommandText.AppendLine("       TipoNF.Ds_ModeloNF,")
        strCommandText.AppendLine("       TipoNF.Ds_Serie,")
        strCommandText.AppendLine("       TipoNF.Ds_TipoNF,")
        strCommandText.AppendLine("       TipoNF.Ic_DisponivelNaEntrada,")
        strCommandText.AppendLine("       TipoNF.Ic_DisponivelNaSaida,")
        strCommandText.AppendLine("       TipoNF.Ic_ObrigatorioDigPessoa,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirBonificacaoDoacaoBrinde,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirCompra,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirDevolucaoComodato,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirDevolucaoCompra,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirDevolucaoDemonstracao,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirDevolucaoGarantia,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirNotaDeCupom,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirOutrasSaida,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirPerdaRouboOuDeterioracao,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirReclamacaoGarantia,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirRemessaConserto,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirTransferenciaEntreFiliais,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirVendaAntecipada,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirVendaComercializacao,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirVendaImobilizado,")
        strCommandText.AppendLine("       TipoNF.Ic_Sincronizado,")
        strCommandText.AppendLine("       TipoNF.Ic_Utilizado,")
        strCommandText.AppendLine("       TipoNF.No_Atualizacao,")
        strCommandText.AppendLine("       TipoNF.No_BDFezAtualizacao,")
        strCommandText.AppendLine("       TipoNF.No_LayOutNF,")
        strCommandText.AppendLine("       TipoNF.No_Sequencial,")
        strCommandText.AppendLine("       TipoNF.Tp_Emissao,")
        strCommandText.AppendLine("       TipoNF.Tp_Numeracao,")
        strCommandText.AppendLine("       Case Tp_Emissao When 1 Then 'MANUSCRITA' When 2 Then 'IMPRESSORA MATRICIAL' When 3 Then 'IMPRESSORA LASER OU JATO NFE' When 21 Then 'NÃO EXISTE IMPRESSÃO' Else '' End As Ds_TipoEmissaoNFE,")
        strCommandText.AppendLine("       Case Tp_Numeracao When 1 Then 'INFORMADA PELO USUARIO' When 2 Then 'CONTROLADA PELO SISTEMA' Else '' End As Ds_TipoControleNumeracaoNF,")
        strCommandText.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strCommandText.AppendLine("FROM   TipoNF")

        ' Same parameter names as the list query, @CdPessoaUsuaria and @CdTipoNF, so callers can
        ' bind both queries the same way.
        If CdPessoaUsuaria <> 0 Then
            If Not blnJaCondicionou Then
                strCommandText.AppendLine("WHERE    ")
                blnJaCondicionou = True
            Else
                strCommandText.AppendLine("         And ")
            End If
            strCommandText.AppendLine("TipoNF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' If only CdTipoNF is non-zero, this condition opens the WHERE clause itself and matches
        ' that type code for every user.
        If CdTipoNF <> 0 Then
            If Not blnJaCondicionou Then
                strCommandText.AppendLine("WHERE    ")
                blnJaCondicionou = True
            Else
                strCommandText.AppendLine("         And ")
            End If
            strCommandText.AppendLine("TipoNF.Cd_TipoNF=@CdTipoNF")
        End If

        Return strCommandText.ToString
    End Function

    ''' <summary>
    ''' Selects the stored columns by the same key filters but without No_Atualizacao,
    ''' No_BDFezAtualizacao, the two CASE labels and the checksum. With both keys non-zero the
    ''' result has at most one row, if the pair is unique, and its row count can serve as an
    ''' existence test.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer _
                           , ByRef CdTipoNF As Byte) As String

        Dim strCommandText As StringBuilder = New StringBuilder()
        Dim blnJaCondicionou As Boolean

        ' Cd_SubSerie comes before Cd_TipoNF here, unlike the other selects, so readers must fetch
        ' fields by name rather than by position.
        strCommandText.AppendLine("SELECT ")
        strCommandText.AppendLine("       TipoNF.Cd_PessoaUsuaria,")
        strCommandText.AppendLine("       TipoNF.Cd_SubSerie,")
        strCommandText.AppendLine("       TipoNF.Cd_TipoNF,")
        strCommandText.AppendLine("       TipoNF.Ds_ModeloNF,")
        strCommandText.AppendLine("       TipoNF.Ds_Serie,")
        strCommandText.AppendLine("       TipoNF.Ds_TipoNF,")
        strCommandText.AppendLine("       TipoNF.Ic_DisponivelNaEntrada,")
        strCommandText.AppendLine("       TipoNF.Ic_DisponivelNaSaida,")
        strCommandText.AppendLine("       TipoNF.Ic_ObrigatorioDigPessoa,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirBonificacaoDoacaoBrinde,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirCompra,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirDevolucaoComodato,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirDevolucaoCompra,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirDevolucaoDemonstracao,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirDevolucaoGarantia,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirNotaDeCupom,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirOutrasSaida,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirPerdaRouboOuDeterioracao,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirReclamacaoGarantia,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirRemessaConserto,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirTransferenciaEntreFiliais,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirVendaAntecipada,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirVendaComercializacao,")
        strCommandText.AppendLine("       TipoNF.Ic_PermitirVendaImobilizado,")
        strCommandText.AppendLine("       TipoNF.Ic_Sincronizado,")
        strCommandText.AppendLine("       TipoNF.Ic_Utilizado,")
        strCommandText.AppendLine("       TipoNF.No_LayOutNF,")
        strCommandText.AppendLine("       TipoNF.No_Sequencial,")
        strCommandText.AppendLine("       TipoNF.Tp_Emissao,")
        ' Ends the select list with no trailing comma, because nothing is computed after the
        ' stored columns.
        strCommandText.AppendLine("       TipoNF.Tp_Numeracao")
        strCommandText.AppendLine("FROM   TipoNF")

        If CdPessoaUsuaria <> 0 Then
            If Not blnJaCondicionou Then
                strCommandText.AppendLine("WHERE    ")
                blnJaCondicionou = True
            Else
                strCommandText.AppendLine("         And ")
            End If
            strCommandText.AppendLine("TipoNF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoNF <> 0 Then
            If Not blnJaCondicionou Then
                strCommandText.AppendLine("WHERE    ")
                blnJaCondicionou = True
            Else
                strCommandText.AppendLine("         And ")
            End If
            strCommandText.AppendLine("TipoNF.Cd_TipoNF=@CdTipoNF")
        End If

        Return strCommandText.ToString
    End Function

    ''' <summary>
    ''' Returns only the row checksum with the same key filters and parameter names as
    ''' _obterSQLSelect. The value is the same expression that the full selects expose as
    ''' No_CheckSum, so the two can be compared directly.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer _
                                    , ByRef CdTipoNF As Byte) As String

        Dim strCommandText As StringBuilder = New StringBuilder()
        Dim blnJaCondicionou As Boolean

        strCommandText.AppendLine("SELECT ")
        ' Because BINARY_CHECKSUM(*) covers all columns, a change to any one of them between two
        ' reads generally gives a different number.
        strCommandText.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strCommandText.AppendLine("FROM   TipoNF")

        ' With both keys at 0 the query returns one checksum per row of the table instead of a
        ' single value.
        If CdPessoaUsuaria <> 0 Then
            If Not blnJaCondicionou Then
                strCommandText.AppendLine("WHERE    ")
                blnJaCondicionou = True
            Else
                strCommandText.AppendLine("         And ")
            End If
            strCommandText.AppendLine("TipoNF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoNF <> 0 Then
            If Not blnJaCondicionou Then
                strCommandText.AppendLine("WHERE    ")
                blnJaCondicionou = True
            Else
                strCommandText.AppendLine("         And ")
            End If
            strCommandText.AppendLine("TipoNF.Cd_TipoNF=@CdTipoNF")
        End If

        Return strCommandText.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim strCommandText As StringBuilder = New StringBuilder()

        ' The column list and the VALUES list are matched by position, so a column added to one
        ' list must be added at the same place in the other.
        strCommandText.AppendLine("INSERT INTO TipoNF")
        strCommandText.AppendLine("           (Cd_PessoaUsuaria")
        strCommandText.AppendLine("           ,Cd_SubSerie")
        strCommandText.AppendLine("           ,Cd_TipoNF")
        strCommandText.AppendLine("           ,Ds_ModeloNF")
        strCommandText.AppendLine("           ,Ds_Serie")
        strCommandText.AppendLine("           ,Ds_TipoNF")
        strCommandText.AppendLine("           ,Ic_DisponivelNaEntrada")
        strCommandText.AppendLine("           ,Ic_DisponivelNaSaida")
        strCommandText.AppendLine("           ,Ic_ObrigatorioDigPessoa")
        strCommandText.AppendLine("           ,Ic_PermitirBonificacaoDoacaoBrinde")
        strCommandText.AppendLine("           ,Ic_PermitirCompra")
        strCommandText.AppendLine("           ,Ic_PermitirDevolucaoComodato")
        strCommandText.AppendLine("           ,Ic_PermitirDevolucaoCompra")
        strCommandText.AppendLine("           ,Ic_PermitirDevolucaoDemonstracao")
        strCommandText.AppendLine("           ,Ic_PermitirDevolucaoGarantia")
        strCommandText.AppendLine("           ,Ic_PermitirNotaDeCupom")
        strCommandText.AppendLine("           ,Ic_PermitirOutrasSaida")
        strCommandText.AppendLine("           ,Ic_PermitirPerdaRouboOuDeterioracao")
        strCommandText.AppendLine("           ,Ic_PermitirReclamacaoGarantia")
        strCommandText.AppendLine("           ,Ic_PermitirRemessaConserto")
        strCommandText.AppendLine("           ,Ic_PermitirTransferenciaEntreFiliais")
        strCommandText.AppendLine("           ,Ic_PermitirVendaAntecipada")
        strCommandText.AppendLine("           ,Ic_PermitirVendaComercializacao")
        strCommandText.AppendLine("           ,Ic_PermitirVendaImobilizado")
        strCommandText.AppendLine("           ,Ic_Sincronizado")
        strCommandText.AppendLine("           ,Ic_Utilizado")
        strCommandText.AppendLine("           ,No_LayOutNF")
        strCommandText.AppendLine("           ,No_Sequencial")
        strCommandText.AppendLine("           ,Tp_Emissao")
        strCommandText.AppendLine("           ,Tp_Numeracao)")
        ' Each value is a parameter, so the caller must add every one of these names to the
        ' command even when the value is a default.
        strCommandText.AppendLine("VALUES")
        strCommandText.AppendLine("           (@Cd_PessoaUsuaria")
        strCommandText.AppendLine("           ,@Cd_SubSerie")
        strCommandText.AppendLine("           ,@Cd_TipoNF")
        strCommandText.AppendLine("           ,@Ds_ModeloNF")
        strCommandText.AppendLine("           ,@Ds_Serie")
        strCommandText.AppendLine("           ,@Ds_TipoNF")
        strCommandText.AppendLine("           ,@Ic_DisponivelNaEntrada")
        strCommandText.AppendLine("           ,@Ic_DisponivelNaSaida")
        strCommandText.AppendLine("           ,@Ic_ObrigatorioDigPessoa")
        strCommandText.AppendLine("           ,@Ic_PermitirBonificacaoDoacaoBrinde")
        strCommandText.AppendLine("           ,@Ic_PermitirCompra")
        strCommandText.AppendLine("           ,@Ic_PermitirDevolucaoComodato")
        strCommandText.AppendLine("           ,@Ic_PermitirDevolucaoCompra")
        strCommandText.AppendLine("           ,@Ic_PermitirDevolucaoDemonstracao")
        strCommandText.AppendLine("           ,@Ic_PermitirDevolucaoGarantia")
        strCommandText.AppendLine("           ,@Ic_PermitirNotaDeCupom")
        strCommandText.AppendLine("           ,@Ic_PermitirOutrasSaida")
        strCommandText.AppendLine("           ,@Ic_PermitirPerdaRouboOuDeterioracao")
        strCommandText.AppendLine("           ,@Ic_PermitirReclamacaoGarantia")
        strCommandText.AppendLine("           ,@Ic_PermitirRemessaConserto")
        strCommandText.AppendLine("           ,@Ic_PermitirTransferenciaEntreFiliais")
        strCommandText.AppendLine("           ,@Ic_PermitirVendaAntecipada")
        strCommandText.AppendLine("           ,@Ic_PermitirVendaComercializacao")
        strCommandText.AppendLine("           ,@Ic_PermitirVendaImobilizado")
        strCommandText.AppendLine("           ,@Ic_Sincronizado")
        strCommandText.AppendLine("           ,@Ic_Utilizado")
        strCommandText.AppendLine("           ,@No_LayOutNF")
        strCommandText.AppendLine("           ,@No_Sequencial")
        strCommandText.AppendLine("           ,@Tp_Emissao")
        strCommandText.AppendLine("           ,@Tp_Numeracao)")

        Return strCommandText.ToString
    End Function

    ''' <summary>
    ''' Rewrites every non-key column of one row, identified by the pair Cd_PessoaUsuaria and
    ''' Cd_TipoNF. Because all of these columns are set, the caller must supply current values for
    ''' fields it does not intend to change, or they will be overwritten.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim strCommandText As StringBuilder = New StringBuilder()

        ' The two key columns appear only in the WHERE clause, so this statement cannot change a
        ' row's key.
        strCommandText.AppendLine("Update TipoNF")
        strCommandText.AppendLine("SET    Cd_SubSerie = @Cd_SubSerie")
        strCommandText.AppendLine("      ,Ds_ModeloNF = @Ds_ModeloNF")
        strCommandText.AppendLine("      ,Ds_Serie = @Ds_Serie")
        strCommandText.AppendLine("      ,Ds_TipoNF = @Ds_TipoNF")
        strCommandText.AppendLine("      ,Ic_DisponivelNaEntrada = @Ic_DisponivelNaEntrada")
        strCommandText.AppendLine("      ,Ic_DisponivelNaSaida = @Ic_DisponivelNaSaida")
        strCommandText.AppendLine("      ,Ic_ObrigatorioDigPessoa = @Ic_ObrigatorioDigPessoa")
        strCommandText.AppendLine("      ,Ic_PermitirBonificacaoDoacaoBrinde = @Ic_PermitirBonificacaoDoacaoBrinde")
        strCommandText.AppendLine("      ,Ic_PermitirCompra = @Ic_PermitirCompra")
        strCommandText.AppendLine("      ,Ic_PermitirDevolucaoComodato = @Ic_PermitirDevolucaoComodato")
        strCommandText.AppendLine("      ,Ic_PermitirDevolucaoCompra = @Ic_PermitirDevolucaoCompra")
        strCommandText.AppendLine("      ,Ic_PermitirDevolucaoDemonstracao = @Ic_PermitirDevolucaoDemonstracao")
        strCommandText.AppendLine("      ,Ic_PermitirDevolucaoGarantia = @Ic_PermitirDevolucaoGarantia")
        strCommandText.AppendLine("      ,Ic_PermitirNotaDeCupom = @Ic_PermitirNotaDeCupom")
        strCommandText.AppendLine("      ,Ic_PermitirOutrasSaida = @Ic_PermitirOutrasSaida")
        strCommandText.AppendLine("      ,Ic_PermitirPerdaRouboOuDeterioracao = @Ic_PermitirPerdaRouboOuDeterioracao")
        strCommandText.AppendLine("      ,Ic_PermitirReclamacaoGarantia = @Ic_PermitirReclamacaoGarantia")
        strCommandText.AppendLine("      ,Ic_PermitirRemessaConserto = @Ic_PermitirRemessaConserto")
        strCommandText.AppendLine("      ,Ic_PermitirTransferenciaEntreFiliais = @Ic_PermitirTransferenciaEntreFiliais")
        strCommandText.AppendLine("      ,Ic_PermitirVendaAntecipada = @Ic_PermitirVendaAntecipada")
        strCommandText.AppendLine("      ,Ic_PermitirVendaComercializacao = @Ic_PermitirVendaComercializacao")
        strCommandText.AppendLine("      ,Ic_PermitirVendaImobilizado = @Ic_PermitirVendaImobilizado")
        strCommandText.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        strCommandText.AppendLine("      ,Ic_Utilizado = @Ic_Utilizado")
        strCommandText.AppendLine("      ,No_LayOutNF = @No_LayOutNF")
        strCommandText.AppendLine("      ,No_Sequencial = @No_Sequencial")
        strCommandText.AppendLine("      ,Tp_Emissao = @Tp_Emissao")
        strCommandText.AppendLine("      ,Tp_Numeracao = @Tp_Numeracao")
        ' Both key conditions are required, so exactly the rows with this user and type pair are
        ' updated; if no row matches, nothing changes and no error is raised.
        strCommandText.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strCommandText.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")

        Return strCommandText.ToString
    End Function

    ''' <summary>
    ''' Removes the rows matching both key parameters. A pair that does not exist deletes nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim strCommandText As StringBuilder = New StringBuilder()

        ' Uses the underscored parameter names @Cd_PessoaUsuaria and @Cd_TipoNF, like the insert
        ' and update, not the names the selects use.
        strCommandText.AppendLine("DELETE ")
        strCommandText.AppendLine("FROM   TipoNF")
        strCommandText.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strCommandText.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")

        Return strCommandText.ToString
    End Function

    ''' <summary>
    ''' FunÃ§Ã£o que retorna a consulta SQL a ser executada em determinada
    ''' base de dados, prÃ© selecionada em tempo de execuÃ§Ã£o do aplicativo.
    ''' Esse recurso permite a implementaÃ§Ã£o de vÃ¡rios SGDB.
    ''' </summary>
    ''' <returns>String com o SQL correspondente ao SGDB selecionado para
    ''' a execuÃ§Ã£o do sistema.</returns>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        ' Stamps one row's No_CheckSumPAF with a checksum of a constant string literal followed by
        ' most stored columns. The two keys, both availability flags, No_Atualizacao and
        ' No_BDFezAtualizacao are left out, so changing only those does not change the stamp.
        Dim strCommandText As StringBuilder = New StringBuilder()

        strCommandText.AppendLine("Update TipoNF")
        ' The literal and the column list must match _selectValidarCheckSumDeRegistroPAFSQL
        ' argument for argument and in the same order. Otherwise a row stamped here would
        ' generally fail validation even when untouched.
        strCommandText.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_SubSerie")
        strCommandText.AppendLine("      ,Ds_ModeloNF")
        strCommandText.AppendLine("      ,Ds_Serie")
        strCommandText.AppendLine("      ,Ds_TipoNF")
        strCommandText.AppendLine("      ,Ic_ObrigatorioDigPessoa")
        strCommandText.AppendLine("      ,Ic_PermitirBonificacaoDoacaoBrinde")
        strCommandText.AppendLine("      ,Ic_PermitirCompra")
        strCommandText.AppendLine("      ,Ic_PermitirDevolucaoComodato")
        strCommandText.AppendLine("      ,Ic_PermitirDevolucaoCompra")
        strCommandText.AppendLine("      ,Ic_PermitirDevolucaoDemonstracao")
        strCommandText.AppendLine("      ,Ic_PermitirDevolucaoGarantia")
        strCommandText.AppendLine("      ,Ic_PermitirNotaDeCupom")
        strCommandText.AppendLine("      ,Ic_PermitirOutrasSaida")
        strCommandText.AppendLine("      ,Ic_PermitirPerdaRouboOuDeterioracao")
        strCommandText.AppendLine("      ,Ic_PermitirReclamacaoGarantia")
        strCommandText.AppendLine("      ,Ic_PermitirRemessaConserto")
        strCommandText.AppendLine("      ,Ic_PermitirTransferenciaEntreFiliais")
        strCommandText.AppendLine("      ,Ic_PermitirVendaAntecipada")
        strCommandText.AppendLine("      ,Ic_PermitirVendaComercializacao")
        strCommandText.AppendLine("      ,Ic_PermitirVendaImobilizado")
        strCommandText.AppendLine("      ,Ic_Sincronizado")
        strCommandText.AppendLine("      ,Ic_Utilizado")
        strCommandText.AppendLine("      ,No_LayOutNF")
        strCommandText.AppendLine("      ,No_Sequencial")
        strCommandText.AppendLine("      ,Tp_Emissao")
        strCommandText.AppendLine("      ,Tp_Numeracao)")
        ' Only the row identified by both keys is stamped, so this must run after each insert or
        ' update of that row for its later validation to return zero.
        strCommandText.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strCommandText.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")

        Return strCommandText.ToString
    End Function

    ''' <summary>
    ''' FunÃ§Ã£o que retorna a consulta SQL a ser executada em determinada
    ''' base de dados, prÃ© selecionada em tempo de execuÃ§Ã£o do aplicativo.
    ''' Esse recurso permite a implementaÃ§Ã£o de vÃ¡rios SGDB.
    ''' </summary>
    ''' <returns>String com o SQL correspondente ao SGDB selecionado para
    ''' a execuÃ§Ã£o do sistema.</returns>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        ' Stores the current row count of TipoNF in CheckSumTabela under the name 'TipoNF'.
        ' _selectValidarCheckSumDeTabelaPAFSQL later compares against this value.
        Dim strCommandText As StringBuilder = New StringBuilder()

        strCommandText.AppendLine("UPDATE CheckSumTabela")
        ' The stored value is a count, not a hash. For example, 12 rows store 12, and inserting or
        ' deleting a row without rerunning this statement makes validation return 1 or -1.
        strCommandText.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TipoNF)")
        ' If CheckSumTabela has no row named 'TipoNF', the update affects zero rows and nothing is
        ' stored.
        strCommandText.AppendLine("WHERE  Nm_Tabela = 'TipoNF'")

        Return strCommandText.ToString
    End Function

    ''' <summary>
    ''' FunÃ§Ã£o que retorna a consulta SQL a ser executada em determinada
    ''' base de dados, prÃ© selecionada em tempo de execuÃ§Ã£o do aplicativo.
    ''' Esse recurso permite a implementaÃ§Ã£o de vÃ¡rios SGDB.
    ''' </summary>
    ''' <returns>String com o SQL correspondente ao SGDB selecionado para
    ''' a execuÃ§Ã£o do sistema.</returns>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        ' Returns Qt_DiferencaCheckSum as the current row count minus the count stored by
        ' _selectUpDateCheckSumDeTabelaPAFSQL, so zero means the count is unchanged since the last
        ' stamp.
        Dim strCommandText As StringBuilder = New StringBuilder()

        ' The subquery yields one value per table name. If no 'TipoNF' row exists in
        ' CheckSumTabela, it is NULL and the subtraction returns NULL, not a number.
        strCommandText.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        strCommandText.AppendLine("                             FROM   CheckSumTabela")
        ' Worked example: 15 rows in TipoNF and a stored value of 14 give 1. A positive result
        ' means rows were added since stamping, and a negative one means rows were removed.
        strCommandText.AppendLine("                            WHERE  Nm_Tabela = 'TipoNF') As Qt_DiferencaCheckSum")
        strCommandText.AppendLine("FROM   TipoNF")
        Return strCommandText.ToString
    End Function

    ''' <summary>
    ''' FunÃ§Ã£o que retorna a consulta SQL a ser executada em determinada
    ''' base de dados, prÃ© selecionada em tempo de execuÃ§Ã£o do aplicativo.
    ''' Esse recurso permite a implementaÃ§Ã£o de vÃ¡rios SGDB.
    ''' </summary>
    ''' <returns>String com o SQL correspondente ao SGDB selecionado para
    ''' a execuÃ§Ã£o do sistema.</returns>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        ' Recomputes one row's stamp and subtracts it from the stored No_ChecksumPAF, so the
        ' result is 0 when the covered columns still hold the values they had when
        ' _selectUpDateCheckSumDeRegistroPAFSQL ran.
        Dim strCommandText As StringBuilder = New StringBuilder()

        ' This expression repeats the one in the stamping update. Any column added to or removed
        ' from one list must be changed identically in the other.
        strCommandText.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_SubSerie")
        strCommandText.AppendLine("      ,Ds_ModeloNF")
        strCommandText.AppendLine("      ,Ds_Serie")
        strCommandText.AppendLine("      ,Ds_TipoNF")
        strCommandText.AppendLine("      ,Ic_ObrigatorioDigPessoa")
        strCommandText.AppendLine("      ,Ic_PermitirBonificacaoDoacaoBrinde")
        strCommandText.AppendLine("      ,Ic_PermitirCompra")
        strCommandText.AppendLine("      ,Ic_PermitirDevolucaoComodato")
        strCommandText.AppendLine("      ,Ic_PermitirDevolucaoCompra")
        strCommandText.AppendLine("      ,Ic_PermitirDevolucaoDemonstracao")
        strCommandText.AppendLine("      ,Ic_PermitirDevolucaoGarantia")
        strCommandText.AppendLine("      ,Ic_PermitirNotaDeCupom")
        strCommandText.AppendLine("      ,Ic_PermitirOutrasSaida")
        strCommandText.AppendLine("      ,Ic_PermitirPerdaRouboOuDeterioracao")
        strCommandText.AppendLine("      ,Ic_PermitirReclamacaoGarantia")
        strCommandText.AppendLine("      ,Ic_PermitirRemessaConserto")
        strCommandText.AppendLine("      ,Ic_PermitirTransferenciaEntreFiliais")
        strCommandText.AppendLine("      ,Ic_PermitirVendaAntecipada")
        strCommandText.AppendLine("      ,Ic_PermitirVendaComercializacao")
        strCommandText.AppendLine("      ,Ic_PermitirVendaImobilizado")
        strCommandText.AppendLine("      ,Ic_Sincronizado")
        strCommandText.AppendLine("      ,Ic_Utilizado")
        strCommandText.AppendLine("      ,No_LayOutNF")
        strCommandText.AppendLine("      ,No_Sequencial")
        strCommandText.AppendLine("      ,Tp_Emissao")
        strCommandText.AppendLine("      ,Tp_Numeracao)")
        strCommandText.AppendLine("FROM   TipoNF")
        ' With no matching row the query returns an empty result rather than a difference, and a
        ' NULL stored stamp makes the difference NULL.
        strCommandText.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strCommandText.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")

        Return strCommandText.ToString
    End Function
End Class
