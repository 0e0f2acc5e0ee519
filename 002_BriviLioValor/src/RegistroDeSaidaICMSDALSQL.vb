Friend Class RegistroDeSaidaICMSDALSQL

#Region "Select"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim instrucaoSql As New System.Text.StringBuilder

        Return instrucaoSql.ToString()

    End Function

    ''' <summary>
    ''' Returns the full row, with the destination UF name joined in and a checksum column, filtered
    ''' by whichever of the eight arguments are set. Each Optional argument defaults to Nothing,
    ''' which is 0 for Integer and Byte and Date.MinValue for Date, so a filter on a real value of 0
    ''' cannot be requested this way. TxIcms follows a different rule, described at its test below.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCfop As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdTipoNF As Byte = Nothing, Optional ByVal DtEscrituracao As Date = Nothing, Optional ByVal NoAno As Integer = Nothing, Optional ByVal NoDocumentoFiscalInicial As Integer = Nothing, Optional ByVal NoMes As Integer = Nothing, Optional ByVal TxIcms As Decimal = Nothing) As String

        Dim instrucaoSql As New System.Text.StringBuilder

        instrucaoSql.AppendLine("SELECT ")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Cd_PessoaUsuaria,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Cd_Cfop,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Cd_TipoNF,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Dt_Escrituracao,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.No_Ano,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.No_DocumentoFiscalInicial,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.No_Mes,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Tx_Icms,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Cd_UFDestino,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Ds_ObservacaoSistema,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Ds_ObservacaoUsuario,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Dt_Movimento,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Ic_Cancelada,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Ic_Sincronizado,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.No_DocumentoFiscalFinal,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.No_Impressora,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Qt_ContReducoes,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Vl_BaseCalculoICMS,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Vl_Contabil,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Vl_Icms,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Vl_IsentasOuNaoTributada,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Vl_Outras,")
        ' Nm_UF comes from the UF table and is aliased Nm_UFDestino, which is the name a reader of
        ' the result must use for it.
        instrucaoSql.AppendLine("       UF.Nm_UF As Nm_UFDestino,")
        ' BINARY_CHECKSUM(*) is computed by SQL Server over the row's columns and returned as
        ' No_CheckSum without being stored anywhere, so it reflects the row's values at the moment
        ' of the read.
        instrucaoSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        instrucaoSql.AppendLine("FROM   RegistroDeSaidaICMS")
        ' INNER JOIN drops any RegistroDeSaidaICMS row whose Cd_UFDestino has no matching
        ' UF.Cd_UF, so such rows never appear in this result however the filters are set.
        instrucaoSql.AppendLine("       INNER JOIN UF On UF.Cd_UF = RegistroDeSaidaICMS.Cd_UFDestino")

        ' This flag is False until the first filter is written; that filter emits WHERE and sets
        ' the flag, and each later filter emits And instead. For example, with only CdCfop=5 and
        ' NoMes=3 set, the text ends in WHERE Cd_Cfop=@CdCfop And No_Mes=@NoMes. With no filter
        ' set, no WHERE is written and every joined row is returned.
        Dim _primeiraCondicao As Boolean

        ' Comparing an Integer with Nothing tests it against 0, so this filter is added for any
        ' non-zero code, negative ones included.
        If Not CdCfop = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            ' The parameter here is @CdCfop, with no underscore, unlike @Cd_Cfop in the insert,
            ' update and delete texts, so the command must bind the name used in this text.
            instrucaoSql.AppendLine("RegistroDeSaidaICMS.Cd_Cfop=@CdCfop")

        End If

        If Not CdPessoaUsuaria = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        ' A Byte compared with Nothing is tested against 0, so a Cd_TipoNF of 0 can never be
        ' filtered on, and any other value from 1 to 255 is.
        If Not CdTipoNF = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.Cd_TipoNF=@CdTipoNF")

        End If

        ' A Date equals Nothing only when it is Date.MinValue, so any other date adds an
        ' exact-match filter on Dt_Escrituracao. A time part, if present, takes part in that
        ' equality.
        If Not DtEscrituracao = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.Dt_Escrituracao=@DtEscrituracao")

        End If

        If Not NoAno = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.No_Ano=@NoAno")

        End If

        If Not NoDocumentoFiscalInicial = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.No_DocumentoFiscalInicial=@NoDocumentoFiscalInicial")

        End If

        If Not NoMes = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.No_Mes=@NoMes")

        End If

        ' This filter uses -1, not Nothing, as its "no filter" marker. An omitted TxIcms defaults
        ' to 0, which is not -1, so it still adds Tx_Icms=@TxIcms and the caller must bind
        ' @TxIcms. A caller wanting no rate filter passes -1, and a rate of 0 is matched as a real
        ' value.
        If Not TxIcms = -1 Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.Tx_Icms=@TxIcms")

        End If

        Return instrucaoSql.ToString()

    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect for the same argument values, but all eight
    ''' values are required instead of optional. They are declared ByRef yet only read, never
    ''' assigned, so the caller's variables come back unchanged.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef DtEscrituracao As Date, ByRef NoAno As Integer, ByRef NoDocumentoFiscalInicial As Integer, ByRef NoMes As Integer, ByRef TxIcms As Decimal) As String

        Dim instrucaoSql As New System.Text.StringBuilder

        instrucaoSql.AppendLine("SELECT ")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Cd_PessoaUsuaria,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Cd_Cfop,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Cd_TipoNF,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Dt_Escrituracao,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.No_Ano,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.No_DocumentoFiscalInicial,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.No_Mes,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Tx_Icms,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Cd_UFDestino,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Ds_ObservacaoSistema,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Ds_ObservacaoUsuario,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Dt_Movimento,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Ic_Cancelada,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Ic_Sincronizado,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.No_DocumentoFiscalFinal,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.No_Impressora,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Qt_ContReducoes,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Vl_BaseCalculoICMS,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Vl_Contabil,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Vl_Icms,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Vl_IsentasOuNaoTributada,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Vl_Outras,")
        instrucaoSql.AppendLine("       UF.Nm_UF As Nm_UFDestino,")
        instrucaoSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        instrucaoSql.AppendLine("FROM   RegistroDeSaidaICMS")
        instrucaoSql.AppendLine("       INNER JOIN UF On UF.Cd_UF = RegistroDeSaidaICMS.Cd_UFDestino")

        Dim _primeiraCondicao As Boolean

        ' As in _consultarSQLSelect, each set argument opens the WHERE or adds an And, in the
        ' fixed order Cd_Cfop, Cd_PessoaUsuaria, Cd_TipoNF, Dt_Escrituracao, No_Ano,
        ' No_DocumentoFiscalInicial, No_Mes, Tx_Icms. This order changes only the text, not which
        ' rows match.
        If Not CdCfop = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.Cd_Cfop=@CdCfop")

        End If

        If Not CdPessoaUsuaria = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If Not CdTipoNF = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.Cd_TipoNF=@CdTipoNF")

        End If

        If Not DtEscrituracao = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.Dt_Escrituracao=@DtEscrituracao")

        End If

        If Not NoAno = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.No_Ano=@NoAno")

        End If

        If Not NoDocumentoFiscalInicial = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.No_DocumentoFiscalInicial=@NoDocumentoFiscalInicial")

        End If

        If Not NoMes = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.No_Mes=@NoMes")

        End If

        ' Only -1 leaves the rate out here as well, so passing 0 filters on a zero rate.
        If Not TxIcms = -1 Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.Tx_Icms=@TxIcms")

        End If

        Return instrucaoSql.ToString()

    End Function

    ''' <summary>
    ''' Selects only the table's own columns, with no UF join and no checksum. Unlike the two
    ''' builders above, it therefore also finds rows whose Cd_UFDestino has no UF entry. Its column
    ''' order differs from theirs, so a reader indexing columns by position sees a different layout.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef DtEscrituracao As Date, ByRef NoAno As Integer, ByRef NoDocumentoFiscalInicial As Integer, ByRef NoMes As Integer, ByRef TxIcms As Decimal) As String

        Dim instrucaoSql As New System.Text.StringBuilder

        instrucaoSql.AppendLine("SELECT ")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Cd_PessoaUsuaria,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Cd_Cfop,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Cd_TipoNF,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Cd_UFDestino,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Ds_ObservacaoSistema,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Ds_ObservacaoUsuario,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Dt_Escrituracao,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Dt_Movimento,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Ic_Cancelada,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Ic_Sincronizado,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.No_Ano,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.No_DocumentoFiscalFinal,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.No_DocumentoFiscalInicial,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.No_Impressora,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.No_Mes,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Qt_ContReducoes,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Tx_Icms,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Vl_BaseCalculoICMS,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Vl_Contabil,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Vl_Icms,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Vl_IsentasOuNaoTributada,")
        instrucaoSql.AppendLine("       RegistroDeSaidaICMS.Vl_Outras")
        ' No join is written, so the filters below apply to RegistroDeSaidaICMS alone.
        instrucaoSql.AppendLine("FROM   RegistroDeSaidaICMS")

        Dim _primeiraCondicao As Boolean

        If Not CdCfop = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.Cd_Cfop=@CdCfop")

        End If

        If Not CdPessoaUsuaria = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If Not CdTipoNF = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.Cd_TipoNF=@CdTipoNF")

        End If

        If Not DtEscrituracao = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.Dt_Escrituracao=@DtEscrituracao")

        End If

        If Not NoAno = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.No_Ano=@NoAno")

        End If

        If Not NoDocumentoFiscalInicial = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.No_DocumentoFiscalInicial=@NoDocumentoFiscalInicial")

        End If

        If Not NoMes = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.No_Mes=@NoMes")

        End If

        ' As in the other builders, only -1 drops the rate filter, and a rate of 0 is matched as
        ' Tx_Icms=0.
        If Not TxIcms = -1 Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.Tx_Icms=@TxIcms")

        End If

        Return instrucaoSql.ToString()

    End Function

    ''' <summary>
    ''' Returns only the BINARY_CHECKSUM column, under the same join and filters as _obterSQLSelect.
    ''' A caller can thus compare a checksum read earlier with the current one without fetching
    ''' every column. With several key fields left unset, it returns one checksum per matching row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef DtEscrituracao As Date, ByRef NoAno As Integer, ByRef NoDocumentoFiscalInicial As Integer, ByRef NoMes As Integer, ByRef TxIcms As Decimal) As String

        Dim instrucaoSql As New System.Text.StringBuilder

        instrucaoSql.AppendLine("SELECT ")
        instrucaoSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        instrucaoSql.AppendLine("FROM   RegistroDeSaidaICMS")
        ' The join matches _obterSQLSelect, so both queries return checksums for the same set of
        ' rows, and rows with no UF match are left out of both.
        instrucaoSql.AppendLine("       INNER JOIN UF On UF.Cd_UF = RegistroDeSaidaICMS.Cd_UFDestino")

        Dim _primeiraCondicao As Boolean

        If Not CdCfop = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.Cd_Cfop=@CdCfop")

        End If

        If Not CdPessoaUsuaria = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If Not CdTipoNF = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.Cd_TipoNF=@CdTipoNF")

        End If

        If Not DtEscrituracao = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.Dt_Escrituracao=@DtEscrituracao")

        End If

        If Not NoAno = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.No_Ano=@NoAno")

        End If

        If Not NoDocumentoFiscalInicial = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.No_DocumentoFiscalInicial=@NoDocumentoFiscalInicial")

        End If

        If Not NoMes = Nothing Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.No_Mes=@NoMes")

        End If

        If Not TxIcms = -1 Then

            If _primeiraCondicao = False Then

                instrucaoSql.AppendLine("WHERE    ")
                _primeiraCondicao = True

            Else

                instrucaoSql.AppendLine("         And ")

            End If

            instrucaoSql.AppendLine("RegistroDeSaidaICMS.Tx_Icms=@TxIcms")

        End If

        Return instrucaoSql.ToString()

    End Function

#End Region

#Region "Insert"

    ''' <summary>
    ''' Inserts one row with all 22 data columns. Each VALUES parameter sits in the same position as
    ''' its column, so a column added to one list must be added at the same position in the other.
    ''' No_CheckSumPAF is not written here, so a new row gets no PAF checksum until
    ''' _selectUpDateCheckSumDeRegistroPAFSQL runs for it. The stored table count also falls one
    ''' behind until _selectUpDateCheckSumDeTabelaPAFSQL runs.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim instrucaoSql As New System.Text.StringBuilder

        instrucaoSql.AppendLine("INSERT INTO RegistroDeSaidaICMS")
        instrucaoSql.AppendLine("           (Cd_Cfop")
        instrucaoSql.AppendLine("           ,Cd_PessoaUsuaria")
        instrucaoSql.AppendLine("           ,Cd_TipoNF")
        instrucaoSql.AppendLine("           ,Cd_UFDestino")
        instrucaoSql.AppendLine("           ,Ds_ObservacaoSistema")
        instrucaoSql.AppendLine("           ,Ds_ObservacaoUsuario")
        instrucaoSql.AppendLine("           ,Dt_Escrituracao")
        instrucaoSql.AppendLine("           ,Dt_Movimento")
        instrucaoSql.AppendLine("           ,Ic_Cancelada")
        instrucaoSql.AppendLine("           ,Ic_Sincronizado")
        instrucaoSql.AppendLine("           ,No_Ano")
        instrucaoSql.AppendLine("           ,No_DocumentoFiscalFinal")
        instrucaoSql.AppendLine("           ,No_DocumentoFiscalInicial")
        instrucaoSql.AppendLine("           ,No_Impressora")
        instrucaoSql.AppendLine("           ,No_Mes")
        instrucaoSql.AppendLine("           ,Qt_ContReducoes")
        instrucaoSql.AppendLine("           ,Tx_Icms")
        instrucaoSql.AppendLine("           ,Vl_BaseCalculoICMS")
        instrucaoSql.AppendLine("           ,Vl_Contabil")
        instrucaoSql.AppendLine("           ,Vl_Icms")
        instrucaoSql.AppendLine("           ,Vl_IsentasOuNaoTributada")
        instrucaoSql.AppendLine("           ,Vl_Outras)")
        instrucaoSql.AppendLine("VALUES")
        ' These parameter names carry underscores, matching the column names, unlike the @CdCfop
        ' style of the select builders.
        instrucaoSql.AppendLine("           (@Cd_Cfop")
        instrucaoSql.AppendLine("           ,@Cd_PessoaUsuaria")
        instrucaoSql.AppendLine("           ,@Cd_TipoNF")
        instrucaoSql.AppendLine("           ,@Cd_UFDestino")
        instrucaoSql.AppendLine("           ,@Ds_ObservacaoSistema")
        instrucaoSql.AppendLine("           ,@Ds_ObservacaoUsuario")
        instrucaoSql.AppendLine("           ,@Dt_Escrituracao")
        instrucaoSql.AppendLine("           ,@Dt_Movimento")
        instrucaoSql.AppendLine("           ,@Ic_Cancelada")
        instrucaoSql.AppendLine("           ,@Ic_Sincronizado")
        instrucaoSql.AppendLine("           ,@No_Ano")
        instrucaoSql.AppendLine("           ,@No_DocumentoFiscalFinal")
        instrucaoSql.AppendLine("           ,@No_DocumentoFiscalInicial")
        instrucaoSql.AppendLine("           ,@No_Impressora")
        instrucaoSql.AppendLine("           ,@No_Mes")
        instrucaoSql.AppendLine("           ,@Qt_ContReducoes")
        instrucaoSql.AppendLine("           ,@Tx_Icms")
        instrucaoSql.AppendLine("           ,@Vl_BaseCalculoICMS")
        instrucaoSql.AppendLine("           ,@Vl_Contabil")
        instrucaoSql.AppendLine("           ,@Vl_Icms")
        instrucaoSql.AppendLine("           ,@Vl_IsentasOuNaoTributada")
        instrucaoSql.AppendLine("           ,@Vl_Outras)")

        Return instrucaoSql.ToString()

    End Function

#End Region

#Region "Update"

    ''' <summary>
    ''' Rewrites the 14 non-key columns of the row identified by all eight key fields. The key
    ''' columns themselves are not in the SET list, so this text cannot change them.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim instrucaoSql As New System.Text.StringBuilder

        instrucaoSql.AppendLine("Update RegistroDeSaidaICMS")
        ' The SET columns are the same 14 that the PAF row checksum covers. After an update that
        ' changes any of them, _selectValidarCheckSumDeRegistroPAFSQL returns a non-zero
        ' difference until _selectUpDateCheckSumDeRegistroPAFSQL is run with the same key values.
        instrucaoSql.AppendLine("SET    Cd_UFDestino = @Cd_UFDestino")
        instrucaoSql.AppendLine("      ,Ds_ObservacaoSistema = @Ds_ObservacaoSistema")
        instrucaoSql.AppendLine("      ,Ds_ObservacaoUsuario = @Ds_ObservacaoUsuario")
        instrucaoSql.AppendLine("      ,Dt_Movimento = @Dt_Movimento")
        instrucaoSql.AppendLine("      ,Ic_Cancelada = @Ic_Cancelada")
        instrucaoSql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        instrucaoSql.AppendLine("      ,No_DocumentoFiscalFinal = @No_DocumentoFiscalFinal")
        instrucaoSql.AppendLine("      ,No_Impressora = @No_Impressora")
        instrucaoSql.AppendLine("      ,Qt_ContReducoes = @Qt_ContReducoes")
        instrucaoSql.AppendLine("      ,Vl_BaseCalculoICMS = @Vl_BaseCalculoICMS")
        instrucaoSql.AppendLine("      ,Vl_Contabil = @Vl_Contabil")
        instrucaoSql.AppendLine("      ,Vl_Icms = @Vl_Icms")
        instrucaoSql.AppendLine("      ,Vl_IsentasOuNaoTributada = @Vl_IsentasOuNaoTributada")
        instrucaoSql.AppendLine("      ,Vl_Outras = @Vl_Outras")
        ' All eight key fields must be bound. If their values match no row, the statement affects
        ' zero rows and raises no error. The row count in CheckSumTabela is unaffected because the
        ' number of rows does not change.
        instrucaoSql.AppendLine("WHERE  Cd_Cfop = @Cd_Cfop")
        instrucaoSql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        instrucaoSql.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        instrucaoSql.AppendLine("       And Dt_Escrituracao = @Dt_Escrituracao")
        instrucaoSql.AppendLine("       And No_Ano = @No_Ano")
        instrucaoSql.AppendLine("       And No_DocumentoFiscalInicial = @No_DocumentoFiscalInicial")
        instrucaoSql.AppendLine("       And No_Mes = @No_Mes")
        instrucaoSql.AppendLine("       And Tx_Icms = @Tx_Icms")

        Return instrucaoSql.ToString()

    End Function

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Deletes the row matched by all eight key fields. The stored count in CheckSumTabela is not
    ''' touched, so _selectValidarCheckSumDeTabelaPAFSQL reports -1 for each deleted row until
    ''' _selectUpDateCheckSumDeTabelaPAFSQL runs again.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim instrucaoSql As New System.Text.StringBuilder

        instrucaoSql.AppendLine("DELETE ")
        instrucaoSql.AppendLine("FROM   RegistroDeSaidaICMS")
        instrucaoSql.AppendLine("WHERE  Cd_Cfop = @Cd_Cfop")
        instrucaoSql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        instrucaoSql.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        instrucaoSql.AppendLine("       And Dt_Escrituracao = @Dt_Escrituracao")
        instrucaoSql.AppendLine("       And No_Ano = @No_Ano")
        instrucaoSql.AppendLine("       And No_DocumentoFiscalInicial = @No_DocumentoFiscalInicial")
        instrucaoSql.AppendLine("       And No_Mes = @No_Mes")
        instrucaoSql.AppendLine("       And Tx_Icms = @Tx_Icms")

        Return instrucaoSql.ToString()

    End Function

#End Region

#Region "RotinasPAF"

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM over a fixed string literal followed by the 14
    ''' non-key columns of the row picked by the eight key fields. The key columns are not part of
    ''' the value, so editing a key column leaves the stored checksum matching. Only the 14 listed
    ''' columns are covered.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim instrucaoSql As New System.Text.StringBuilder

        instrucaoSql.AppendLine("Update RegistroDeSaidaICMS")
        ' The literal and the column list, order included, must stay identical to those in
        ' _selectValidarCheckSumDeRegistroPAFSQL. Any difference between the two expressions will
        ' generally make them disagree even for rows that were never changed.
        instrucaoSql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_UFDestino")
        instrucaoSql.AppendLine("      ,Ds_ObservacaoSistema")
        instrucaoSql.AppendLine("      ,Ds_ObservacaoUsuario")
        instrucaoSql.AppendLine("      ,Dt_Movimento")
        instrucaoSql.AppendLine("      ,Ic_Cancelada")
        instrucaoSql.AppendLine("      ,Ic_Sincronizado")
        instrucaoSql.AppendLine("      ,No_DocumentoFiscalFinal")
        instrucaoSql.AppendLine("      ,No_Impressora")
        instrucaoSql.AppendLine("      ,Qt_ContReducoes")
        instrucaoSql.AppendLine("      ,Vl_BaseCalculoICMS")
        instrucaoSql.AppendLine("      ,Vl_Contabil")
        instrucaoSql.AppendLine("      ,Vl_Icms")
        instrucaoSql.AppendLine("      ,Vl_IsentasOuNaoTributada")
        instrucaoSql.AppendLine("      ,Vl_Outras)")
        instrucaoSql.AppendLine("WHERE  Cd_Cfop = @Cd_Cfop")
        instrucaoSql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        instrucaoSql.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        instrucaoSql.AppendLine("       And Dt_Escrituracao = @Dt_Escrituracao")
        instrucaoSql.AppendLine("       And No_Ano = @No_Ano")
        instrucaoSql.AppendLine("       And No_DocumentoFiscalInicial = @No_DocumentoFiscalInicial")
        instrucaoSql.AppendLine("       And No_Mes = @No_Mes")
        instrucaoSql.AppendLine("       And Tx_Icms = @Tx_Icms")

        Return instrucaoSql.ToString()

    End Function

    ''' <summary>
    ''' Records the current row count of RegistroDeSaidaICMS in the CheckSumTabela row named after
    ''' this table. Nothing is inserted here, so if that row does not exist the UPDATE affects no
    ''' rows. The value is a count, so it moves only with inserts and deletes, never with updates.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim instrucaoSql As New System.Text.StringBuilder

        instrucaoSql.AppendLine("UPDATE CheckSumTabela")
        ' No WHERE restricts the subquery, so every row is counted, whatever its Ic_Cancelada or
        ' Ic_Sincronizado values.
        instrucaoSql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM RegistroDeSaidaICMS)")
        instrucaoSql.AppendLine("WHERE  Nm_Tabela = 'RegistroDeSaidaICMS'")

        Return instrucaoSql.ToString()

    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count as Qt_DiferencaCheckSum. With 120
    ''' stored and 121 rows present, the result is 1, and 0 means they agree. If CheckSumTabela has
    ''' no row named RegistroDeSaidaICMS, the subquery yields NULL, and so does the difference.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim instrucaoSql As New System.Text.StringBuilder

        instrucaoSql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        instrucaoSql.AppendLine("                             FROM   CheckSumTabela")
        instrucaoSql.AppendLine("                            WHERE  Nm_Tabela = 'RegistroDeSaidaICMS') As Qt_DiferencaCheckSum")
        instrucaoSql.AppendLine("FROM   RegistroDeSaidaICMS")

        Return instrucaoSql.ToString()

    End Function

    ''' <summary>
    ''' Returns the stored No_ChecksumPAF minus a fresh checksum of the same expression, for the row
    ''' picked by the eight key fields. A result of 0 shows the 14 covered columns match what was
    ''' last checksummed, though BINARY_CHECKSUM can give equal values for different data. A
    ''' non-zero result shows a mismatch. A key that matches no row returns no result row at all.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim instrucaoSql As New System.Text.StringBuilder

        instrucaoSql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_UFDestino")
        instrucaoSql.AppendLine("      ,Ds_ObservacaoSistema")
        instrucaoSql.AppendLine("      ,Ds_ObservacaoUsuario")
        instrucaoSql.AppendLine("      ,Dt_Movimento")
        instrucaoSql.AppendLine("      ,Ic_Cancelada")
        instrucaoSql.AppendLine("      ,Ic_Sincronizado")
        instrucaoSql.AppendLine("      ,No_DocumentoFiscalFinal")
        instrucaoSql.AppendLine("      ,No_Impressora")
        instrucaoSql.AppendLine("      ,Qt_ContReducoes")
        instrucaoSql.AppendLine("      ,Vl_BaseCalculoICMS")
        instrucaoSql.AppendLine("      ,Vl_Contabil")
        instrucaoSql.AppendLine("      ,Vl_Icms")
        instrucaoSql.AppendLine("      ,Vl_IsentasOuNaoTributada")
        instrucaoSql.AppendLine("      ,Vl_Outras)")
        instrucaoSql.AppendLine("FROM   RegistroDeSaidaICMS")
        instrucaoSql.AppendLine("WHERE  Cd_Cfop = @Cd_Cfop")
        instrucaoSql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        instrucaoSql.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        instrucaoSql.AppendLine("       And Dt_Escrituracao = @Dt_Escrituracao")
        instrucaoSql.AppendLine("       And No_Ano = @No_Ano")
        instrucaoSql.AppendLine("       And No_DocumentoFiscalInicial = @No_DocumentoFiscalInicial")
        instrucaoSql.AppendLine("       And No_Mes = @No_Mes")
        instrucaoSql.AppendLine("       And Tx_Icms = @Tx_Icms")

        Return instrucaoSql.ToString()

    End Function

#End Region

End Class
