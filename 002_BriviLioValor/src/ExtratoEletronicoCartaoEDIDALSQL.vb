' Builds SQL Server statement text for the ExtratoEletronicoCartaoEDI table as plain strings, with
' one shared function per statement, and leaves running the SQL and binding its parameters to
' callers. The select builders add WHERE conditions one at a time from optional key values, while
' the insert, update and delete texts are fixed and expect every named parameter to be bound. No
' function opens a connection or keeps state, so they can be called in any order. The coupling
' that matters is parameter spelling: the select builders use names such as @CdPessoaUsuaria, and
' the write statements use @Cd_PessoaUsuaria. Several selects also return a BINARY_CHECKSUM
' computed over the whole row.
Imports System.Text
Imports BriviLio.Valor.Comum
Imports System.ServiceModel

''' <summary>
''' The class has only Shared functions and no fields, so calls never share or change state. Friend
''' keeps these builders visible only inside this assembly.
''' </summary>
Friend Class ExtratoEletronicoCartaoEDIDALSQL
#Region "Seleciona"
    ''' <summary>
    ''' Returns a one-row, one-column query giving the highest Id_LancamentoEDI in the whole table.
    ''' The query has no filter by Cd_PessoaUsuaria or Id_ResumoEletronicoCartaoEDI, so the maximum
    ''' comes from all users and all summaries together.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim vSQLText As New StringBuilder

        ' Max over an empty table yields NULL. IsNull turns that into 0, so the caller always
        ' reads an integer and never a DBNull.
        vSQLText.AppendLine("Select IsNull(Max(Id_LancamentoEDI),0) As Id_LancamentoEDI")
        vSQLText.AppendLine("From ExtratoEletronicoCartaoEDI")

        Return vSQLText.ToString()
    End Function
    ''' <summary>
    ''' Each optional argument left at 0 is omitted from the WHERE clause, so 0 cannot be used to
    ''' search for a key whose value is really 0. The filter-building part matches _obterSQLSelect,
    ''' and for the same argument values both functions return identical text.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = 0,
                                               Optional IdLancamentoEDI As Integer = 0,
                                               Optional IdResumoEletronicoCartaoEDI As Integer = 0) As String


        Dim vSelect As New StringBuilder
        vSelect.AppendLine("SELECT ")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Cd_PessoaUsuaria,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Ds_Autorizacao,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.No_Transacao,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Ds_MotivoRejeicao,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Ds_NumeroCartao,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Ds_Terminal,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Ds_TipoCaptura,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Dt_CapturaTransacao,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Dt_ComprovanteVenda,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Dt_EmissaoArquivo,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Dt_ResumoVenda,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Id_LancamentoEDI,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Vl_ComprovanteVenda,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Vl_Desconto,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Vl_Liquido,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Ic_Duplicado,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Ic_Sincronizado,")
        ' With the * argument, BINARY_CHECKSUM covers every column of the table row, including
        ' columns not listed above. A change to any column can therefore alter No_CheckSum. Equal
        ' checksums do not strictly prove that two rows are equal.
        vSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        vSelect.AppendLine("FROM   ExtratoEletronicoCartaoEDI")

        ' vWhere starts as False. The first filter that is present writes WHERE and sets the flag,
        ' and every later filter writes And instead. This keeps the clause valid whichever subset
        ' of the three keys is non-zero.
        Dim vWhere As Boolean

        ' For example, CdPessoaUsuaria=5, IdLancamentoEDI=0 and IdResumoEletronicoCartaoEDI=7 give
        ' "WHERE Cd_PessoaUsuaria=@CdPessoaUsuaria" followed by "And
        ' Id_ResumoEletronicoCartaoEDI=@IdResumoEletronicoCartaoEDI". The lancamento filter is
        ' skipped entirely.
        If CdPessoaUsuaria <> 0 Then
            If Not vWhere Then
                vSelect.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSelect.AppendLine("         And ")
            End If

            ' Only the parameter name goes into the text; the value 5 itself is never
            ' concatenated. The caller must add @CdPessoaUsuaria, without an underscore, whenever
            ' this filter is emitted.
            vSelect.AppendLine("ExtratoEletronicoCartaoEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If IdLancamentoEDI <> 0 Then
            If Not vWhere Then
                vSelect.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSelect.AppendLine("         And ")
            End If

            vSelect.AppendLine("ExtratoEletronicoCartaoEDI.Id_LancamentoEDI=@IdLancamentoEDI")
        End If

        If IdResumoEletronicoCartaoEDI <> 0 Then
            If Not vWhere Then
                vSelect.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSelect.AppendLine("         And ")
            End If

            vSelect.AppendLine("ExtratoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI=@IdResumoEletronicoCartaoEDI")
        End If

        ' When all three arguments are 0, no WHERE is written and the query returns every row of
        ' the table with its checksum.
        Return vSelect.ToString()
    End Function
    Friend Shared Function _consultarExtratoEletronicoCartaoEDI(CdPessoaUsuaria As Integer,
                                                                NoTipoResumoVenda As Integer,
                                                                DtInicial As DateTime,
                                                                DtFinal As DateTime,
                                                                Optional IdBandeira As Integer = -1,
                                                                Optional IdAdministradoraCartao As Integer = 0) As String


        Dim vSelect As New StringBuilder
        ' The "-- Não" markers are SQL line comments inside the generated text. They stay harmless
        ' only because AppendLine ends each piece with a newline. Joining these pieces with Append
        ' would comment out every column that follows on the same line.
        vSelect.AppendLine("SELECT   ExtratoEletronicoCartaoEDI.Cd_PessoaUsuaria  -- Não")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Id_ComprovanteVenda")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Nm_AdministradoraCartao")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Nm_Bandeira")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.No_Estabelecimento -- Não")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.No_SequenciaArquivo -- Não")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.No_ResumoDeVenda -- Não")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.No_TipoResumoVenda -- Não")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Ds_TipoResumoVenda")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Ds_Terminal")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Ds_TipoCaptura")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Ds_NumeroCartao")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.No_Transacao")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Ds_Autorizacao")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Ds_MotivoRejeicao")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Dt_ComprovanteVenda")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Dt_CapturaTransacao")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Dt_ResumoVenda")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Dt_EmissaoArquivo")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.No_Banco")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.No_Agencia")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.No_Conta")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Dt_Credito")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Tx_Comissao")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Tx_Garantia")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Vl_ComprovanteVenda")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Vl_Desconto")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Vl_Liquido")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Ic_Duplicado")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Dt_CreditoParcela -- Não")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.No_Parcela -- Não")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Vl_Parcela -- Não")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Vl_DescontoParcela -- Não")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Vl_LiquidoParcela -- Não")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Hr_InicioImportacao -- Não")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Hr_FinalImportacao -- Não")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.No_LanCcBancaria")
        vSelect.AppendLine("        ,ExtratoEletronicoCartaoEDI.Ic_Sincronizado -- Não")
        vSelect.AppendLine("        ,BINARY_CHECKSUM(*) As No_CheckSum")
        vSelect.AppendLine("FROM     ExtratoEletronicoCartaoEDI")


        ' Type 1 filters on Dt_CapturaTransacao, and types 2, 3, 4 and 9 filter on Dt_Credito.
        ' Changing a type's branch therefore changes which date the period refers to, and not just
        ' which rows are grouped.
        If NoTipoResumoVenda = 1 Then ' Pedido de Venda
            vSelect.AppendLine("WHERE    ExtratoEletronicoCartaoEDI.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            vSelect.AppendLine("     And ExtratoEletronicoCartaoEDI.No_TipoResumoVenda = 1")
            ' Convert(Date, ...) removes the time part before Between, which is inclusive at both
            ' ends. A transaction captured late on the final day still falls inside the range even
            ' when @DtFinal is passed with a midnight time.
            vSelect.AppendLine("     And Convert(Date,ExtratoEletronicoCartaoEDI.Dt_CapturaTransacao) Between @DtInicial And @DtFinal")

        ElseIf NoTipoResumoVenda = 2 Then   ' Vendas de Crédito
            ' Branches 2, 3, 4 and 9 differ only in the No_TipoResumoVenda literal. The type
            ' number is written into the text rather than bound, so only these fixed values ever
            ' reach the SQL.
            vSelect.AppendLine("WHERE    ExtratoEletronicoCartaoEDI.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            vSelect.AppendLine("     And ExtratoEletronicoCartaoEDI.No_TipoResumoVenda = 2")
            vSelect.AppendLine("     And Convert(Date,ExtratoEletronicoCartaoEDI.Dt_Credito) Between @DtInicial And @DtFinal")

        ElseIf NoTipoResumoVenda = 3 Then   ' Vendas de Débito
            vSelect.AppendLine("WHERE    ExtratoEletronicoCartaoEDI.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            vSelect.AppendLine("     And ExtratoEletronicoCartaoEDI.No_TipoResumoVenda = 3")
            vSelect.AppendLine("     And Convert(Date,ExtratoEletronicoCartaoEDI.Dt_Credito) Between @DtInicial And @DtFinal")

        ElseIf NoTipoResumoVenda = 4 Then   ' Vendas de Voucher
            vSelect.AppendLine("WHERE    ExtratoEletronicoCartaoEDI.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            vSelect.AppendLine("     And ExtratoEletronicoCartaoEDI.No_TipoResumoVenda = 4") ' Vendas de Voucher
            vSelect.AppendLine("     And Convert(Date,ExtratoEletronicoCartaoEDI.Dt_Credito) Between @DtInicial And @DtFinal")

        ElseIf NoTipoResumoVenda = 9 Then   ' Ajuste de Cobrança
            vSelect.AppendLine("WHERE    ExtratoEletronicoCartaoEDI.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            vSelect.AppendLine("     And ExtratoEletronicoCartaoEDI.No_TipoResumoVenda = 9")
            vSelect.AppendLine("     And Convert(Date,ExtratoEletronicoCartaoEDI.Dt_Credito) Between @DtInicial And @DtFinal")

        End If
        ' These filters start with "And", so they depend on one of the branches above having
        ' written the WHERE clause. A value of 0 leaves the administrator filter out. For
        ' IdBandeira the -1 default leaves it out and 0 is a real brand, as the binder expects.
        If IdAdministradoraCartao <> 0 Then
            vSelect.AppendLine("     And ExtratoEletronicoCartaoEDI.Id_AdministradoraCartao = @IdAdministradoraCartao")

        End If
        If IdBandeira <> -1 Then
            vSelect.AppendLine("     And ExtratoEletronicoCartaoEDI.Id_Bandeira = @IdBandeira")

        End If
        ' ORDER BY uses column positions, not names. Position 3 is Nm_AdministradoraCartao, 1 is
        ' Cd_PessoaUsuaria and 2 is Id_ComprovanteVenda. Inserting or moving a column near the top
        ' of the select list silently changes the sort.
        vSelect.AppendLine("ORDER BY 3,1,2")

        ' 38 Campos

        Return vSelect.ToString()
    End Function
    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but all three arguments are required. They
    ''' are declared ByRef, yet the body only reads them and never assigns them, so callers'
    ''' variables keep their values. A 0 still means the filter is omitted.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                           ByRef IdLancamentoEDI As Integer,
                                           ByRef IdResumoEletronicoCartaoEDI As Integer) As String
        Dim vSelect As New StringBuilder
        vSelect.AppendLine("SELECT ")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Cd_PessoaUsuaria,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Ds_Autorizacao,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.No_Transacao,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Ds_MotivoRejeicao,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Ds_NumeroCartao,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Ds_Terminal,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Ds_TipoCaptura,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Dt_CapturaTransacao,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Dt_ComprovanteVenda,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Dt_EmissaoArquivo,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Dt_ResumoVenda,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Id_LancamentoEDI,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Vl_ComprovanteVenda,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Vl_Desconto,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Vl_Liquido,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Ic_Duplicado,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Ic_Sincronizado,")
        vSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        vSelect.AppendLine("FROM   ExtratoEletronicoCartaoEDI")

        ' This WHERE/And flag logic is the same as in _consultarSQLSelect. Any change to filter
        ' order or parameter names here should be mirrored in the other select builders so that
        ' callers can bind the same parameters for all of them.
        Dim vWhere As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not vWhere Then
                vSelect.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSelect.AppendLine("         And ")
            End If

            vSelect.AppendLine("ExtratoEletronicoCartaoEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If IdLancamentoEDI <> 0 Then
            If Not vWhere Then
                vSelect.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSelect.AppendLine("         And ")
            End If

            vSelect.AppendLine("ExtratoEletronicoCartaoEDI.Id_LancamentoEDI=@IdLancamentoEDI")
        End If

        If IdResumoEletronicoCartaoEDI <> 0 Then
            If Not vWhere Then
                vSelect.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSelect.AppendLine("         And ")
            End If

            vSelect.AppendLine("ExtratoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI=@IdResumoEletronicoCartaoEDI")
        End If

        Return vSelect.ToString()
    End Function
    ''' <summary>
    ''' Selects the same columns and applies the same zero-means-omit filters as _obterSQLSelect,
    ''' but without the No_CheckSum column. The arguments are read only, despite being ByRef.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                            ByRef IdLancamentoEDI As Integer,
                                            ByRef IdResumoEletronicoCartaoEDI As Integer) As String
        Dim vSelect As New StringBuilder
        vSelect.AppendLine("SELECT ")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Cd_PessoaUsuaria,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Ds_Autorizacao,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.No_Transacao,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Ds_MotivoRejeicao,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Ds_NumeroCartao,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Ds_Terminal,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Ds_TipoCaptura,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Dt_CapturaTransacao,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Dt_ComprovanteVenda,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Dt_EmissaoArquivo,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Dt_ResumoVenda,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Id_LancamentoEDI,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Vl_ComprovanteVenda,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Vl_Desconto,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Vl_Liquido,")
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Ic_Duplicado,")
        ' This is the last select-list item, so it has no trailing comma. Adding a column after it
        ' means putting a comma back on this line.
        vSelect.AppendLine("       ExtratoEletronicoCartaoEDI.Ic_Sincronizado")

        vSelect.AppendLine("FROM   ExtratoEletronicoCartaoEDI")

        Dim vWhere As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not vWhere Then
                vSelect.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSelect.AppendLine("         And ")
            End If

            vSelect.AppendLine("ExtratoEletronicoCartaoEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If IdLancamentoEDI <> 0 Then
            If Not vWhere Then
                vSelect.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSelect.AppendLine("         And ")
            End If

            vSelect.AppendLine("ExtratoEletronicoCartaoEDI.Id_LancamentoEDI=@IdLancamentoEDI")
        End If

        If IdResumoEletronicoCartaoEDI <> 0 Then
            If Not vWhere Then
                vSelect.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSelect.AppendLine("         And ")
            End If

            vSelect.AppendLine("ExtratoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI=@IdResumoEletronicoCartaoEDI")
        End If

        Return vSelect.ToString()
    End Function
    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) for the matching rows, one value per row. With all arguments
    ''' 0, there is one checksum for every row in the table. It uses the same filters and parameter
    ''' names as the other select builders, so a caller can compare these values with the
    ''' No_CheckSum that those builders return.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                                     ByRef IdLancamentoEDI As Integer,
                                                     ByRef IdResumoEletronicoCartaoEDI As Integer) As String
        Dim vSelect As New StringBuilder
        vSelect.AppendLine("SELECT ")
        vSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        vSelect.AppendLine("FROM   ExtratoEletronicoCartaoEDI")

        ' The same flag technique as above decides whether each present filter begins with WHERE
        ' or And.
        Dim vWhere As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not vWhere Then
                vSelect.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSelect.AppendLine("         And ")
            End If

            vSelect.AppendLine("ExtratoEletronicoCartaoEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If IdLancamentoEDI <> 0 Then
            If Not vWhere Then
                vSelect.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSelect.AppendLine("         And ")
            End If

            vSelect.AppendLine("ExtratoEletronicoCartaoEDI.Id_LancamentoEDI=@IdLancamentoEDI")
        End If

        If IdResumoEletronicoCartaoEDI <> 0 Then
            If Not vWhere Then
                vSelect.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSelect.AppendLine("         And ")
            End If

            vSelect.AppendLine("ExtratoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI=@IdResumoEletronicoCartaoEDI")
        End If

        Return vSelect.ToString()
    End Function
#End Region
#Region "Insert"
    ''' <summary>
    ''' Inserts one row with 18 explicit columns; No_CheckSum is absent because it is computed in
    ''' the selects and not stored. Id_LancamentoEDI is a bound parameter, so the caller supplies
    ''' the key value. Every parameter listed in VALUES must be added, even when its value is
    ''' DBNull.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim vSQLText As New StringBuilder

        vSQLText.AppendLine("INSERT INTO ExtratoEletronicoCartaoEDI")
        vSQLText.AppendLine("           (Cd_PessoaUsuaria")
        vSQLText.AppendLine("           ,Ds_Autorizacao")
        vSQLText.AppendLine("           ,No_Transacao")
        vSQLText.AppendLine("           ,Ds_MotivoRejeicao")
        vSQLText.AppendLine("           ,Ds_NumeroCartao")
        vSQLText.AppendLine("           ,Ds_Terminal")
        vSQLText.AppendLine("           ,Ds_TipoCaptura")
        vSQLText.AppendLine("           ,Dt_CapturaTransacao")
        vSQLText.AppendLine("           ,Dt_ComprovanteVenda")
        vSQLText.AppendLine("           ,Dt_EmissaoArquivo")
        vSQLText.AppendLine("           ,Dt_ResumoVenda")
        vSQLText.AppendLine("           ,Id_LancamentoEDI")
        vSQLText.AppendLine("           ,Id_ResumoEletronicoCartaoEDI")
        vSQLText.AppendLine("           ,Vl_ComprovanteVenda")
        vSQLText.AppendLine("           ,Vl_Desconto")
        vSQLText.AppendLine("           ,Vl_Liquido")
        vSQLText.AppendLine("           ,Ic_Duplicado")
        vSQLText.AppendLine("           ,Ic_Sincronizado)")
        vSQLText.AppendLine("VALUES")
        ' The write statements name parameters after the column, with underscores, such as
        ' @Cd_PessoaUsuaria. The select builders' filters do not use this spelling, so one
        ' parameter collection cannot serve both kinds of statement unchanged.
        vSQLText.AppendLine("           (@Cd_PessoaUsuaria")
        vSQLText.AppendLine("           ,@Ds_Autorizacao")
        vSQLText.AppendLine("           ,@No_Transacao")
        vSQLText.AppendLine("           ,@Ds_MotivoRejeicao")
        vSQLText.AppendLine("           ,@Ds_NumeroCartao")
        vSQLText.AppendLine("           ,@Ds_Terminal")
        vSQLText.AppendLine("           ,@Ds_TipoCaptura")
        vSQLText.AppendLine("           ,@Dt_CapturaTransacao")
        vSQLText.AppendLine("           ,@Dt_ComprovanteVenda")
        vSQLText.AppendLine("           ,@Dt_EmissaoArquivo")
        vSQLText.AppendLine("           ,@Dt_ResumoVenda")
        vSQLText.AppendLine("           ,@Id_LancamentoEDI")
        vSQLText.AppendLine("           ,@Id_ResumoEletronicoCartaoEDI")
        vSQLText.AppendLine("           ,@Vl_ComprovanteVenda")
        vSQLText.AppendLine("           ,@Vl_Desconto")
        vSQLText.AppendLine("           ,@Vl_Liquido")
        vSQLText.AppendLine("           ,@Ic_Duplicado")
        vSQLText.AppendLine("           ,@Ic_Sincronizado)")

        Return vSQLText.ToString()
    End Function
#End Region
#Region "Update"
    ''' <summary>
    ''' Overwrites the 15 non-key columns of the row identified by three columns. Cd_PessoaUsuaria,
    ''' Id_LancamentoEDI and Id_ResumoEletronicoCartaoEDI appear only in WHERE, so this statement
    ''' can never change a row's key.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim vSQLText As New StringBuilder

        vSQLText.AppendLine("Update ExtratoEletronicoCartaoEDI")
        vSQLText.AppendLine("SET    Ds_Autorizacao = @Ds_Autorizacao")
        vSQLText.AppendLine("      ,No_Transacao = @No_Transacao")
        vSQLText.AppendLine("      ,Ds_MotivoRejeicao = @Ds_MotivoRejeicao")
        vSQLText.AppendLine("      ,Ds_NumeroCartao = @Ds_NumeroCartao")
        vSQLText.AppendLine("      ,Ds_Terminal = @Ds_Terminal")
        vSQLText.AppendLine("      ,Ds_TipoCaptura = @Ds_TipoCaptura")
        vSQLText.AppendLine("      ,Dt_CapturaTransacao = @Dt_CapturaTransacao")
        vSQLText.AppendLine("      ,Dt_ComprovanteVenda = @Dt_ComprovanteVenda")
        vSQLText.AppendLine("      ,Dt_EmissaoArquivo = @Dt_EmissaoArquivo")
        vSQLText.AppendLine("      ,Dt_ResumoVenda = @Dt_ResumoVenda")
        vSQLText.AppendLine("      ,Vl_ComprovanteVenda = @Vl_ComprovanteVenda")
        vSQLText.AppendLine("      ,Vl_Desconto = @Vl_Desconto")
        vSQLText.AppendLine("      ,Vl_Liquido = @Vl_Liquido")
        vSQLText.AppendLine("      ,Ic_Duplicado = @Ic_Duplicado")
        vSQLText.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        ' All three key conditions are fixed and bound, unlike in the select builders, where a 0
        ' drops a filter. A key value of 0 is therefore compared literally. If no row matches, the
        ' update affects zero rows and raises no error.
        vSQLText.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        vSQLText.AppendLine("       And Id_LancamentoEDI = @Id_LancamentoEDI")
        vSQLText.AppendLine("       And Id_ResumoEletronicoCartaoEDI = @Id_ResumoEletronicoCartaoEDI")

        Return vSQLText.ToString()
    End Function
#End Region
#Region "Delete"
    ''' <summary>
    ''' Deletes by the same three-column key as the update, with every condition always present. A
    ''' call whose key matches nothing removes zero rows without an error, and the text gives no way
    ''' to delete by a partial key.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim vSQLText As New StringBuilder

        vSQLText.AppendLine("DELETE ")
        vSQLText.AppendLine("FROM   ExtratoEletronicoCartaoEDI")
        vSQLText.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        vSQLText.AppendLine("       And Id_LancamentoEDI = @Id_LancamentoEDI")
        vSQLText.AppendLine("       And Id_ResumoEletronicoCartaoEDI = @Id_ResumoEletronicoCartaoEDI")


        Return vSQLText.ToString()
    End Function
#End Region

End Class
