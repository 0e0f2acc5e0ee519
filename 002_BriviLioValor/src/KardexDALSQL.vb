Friend Class KardexDALSQL

    ''' <summary>
    ''' Returns a two-statement batch: the SELECT yields the next Kardex code and the UPDATE then
    ''' advances the counter, so the value read is the counter as it stood before the increment.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim strSQL As New System.Text.StringBuilder

        ' The code joins the counter and Parametro.No_BD as text and converts the result back to
        ' integer, so counter 125 with No_BD 3 gives '1253' and then 1253; a joined text beyond
        ' the integer range, such as counter 300000000 with No_BD 1, makes Convert raise an error
        ' instead of returning a code. FROM lists both tables with no join condition, so each
        ' Parametro row is paired with the counter row.
        strSQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        strSQL.AppendLine("FROM    SequenciadorGeral, Parametro")
        strSQL.AppendLine("WHERE   Nm_Atributo = 'Cd_Kardex'")
        ' The increment runs in the same batch right after the read, so each run of this text
        ' consumes one counter value; running only the SELECT part would hand out the same code
        ' again.
        strSQL.AppendLine("UPDATE SequenciadorGeral ")
        strSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        strSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Kardex'")

        Return strSQL.ToString

    End Function


    ''' <summary>
    ''' Builds the detail query over Kardex joined to Produto with up to six optional equality
    ''' filters; a filter is added only when its argument is non-zero, so zero can never match a
    ''' stored zero, and a call with no arguments returns every row of every Cd_PessoaUsuaria.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdKardex As Integer = 0, _
                                               Optional ByVal CdPessoaUsuaria As Integer = 0, _
                                               Optional ByVal CdProduto As Integer = 0, _
                                               Optional ByVal CdSisTubulacao As Byte = 0, _
                                               Optional ByVal CdTipoKardex As Integer = 0, _
                                               Optional ByVal CdTipoMovimentoKardex As Integer = 0) As String

        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       Kardex.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       Kardex.Cd_Kardex,")
        strSQL.AppendLine("       Kardex.Cd_Almoxarifado,")
        strSQL.AppendLine("       Kardex.Cd_Produto,")
        strSQL.AppendLine("       Kardex.Cd_SisTubulacao,")
        strSQL.AppendLine("       Kardex.Cd_TipoKardex,")
        strSQL.AppendLine("       Kardex.Cd_TipoMovimentoKardex,")
        strSQL.AppendLine("       Kardex.Dt_Movimento,")
        strSQL.AppendLine("       Kardex.Ic_Sincronizado,")
        strSQL.AppendLine("       Kardex.Qt_Unidade,")
        strSQL.AppendLine("       Kardex.Vl_Unitario,")
        strSQL.AppendLine("       Produto.Nm_Produto,")
        ' BINARY_CHECKSUM(*) covers all columns of the joined Kardex and Produto row, not only the
        ' listed ones, so a change to any column of either table changes No_CheckSum;
        ' _obterNoCheckSumSQLSelect computes the same expression over the same join, which allows
        ' the two values to be compared.
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   Kardex")
        strSQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria ")
        strSQL.AppendLine("       And Produto.Cd_Produto = Kardex.Cd_Produto")

        ' indWhere starts False, so the first non-zero filter emits WHERE and each later one emits
        ' And; with only CdPessoaUsuaria 5 and CdProduto 7 set, the tail reads WHERE,
        ' Kardex.Cd_PessoaUsuaria=@CdPessoaUsuaria, And, Kardex.Cd_Produto=@CdProduto, each on its
        ' own line.
        Dim indWhere As Boolean

        If CdKardex <> 0 Then
            If Not indWhere Then
                strSQL.AppendLine("WHERE    ")
                indWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            ' These placeholders use names without an underscore, unlike the insert, update and
            ' delete texts; the caller must add a parameter for every filter that was emitted, and
            ' the values themselves never enter the text.
            strSQL.AppendLine("Kardex.Cd_Kardex=@CdKardex")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not indWhere Then
                strSQL.AppendLine("WHERE    ")
                indWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Kardex.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProduto <> 0 Then
            If Not indWhere Then
                strSQL.AppendLine("WHERE    ")
                indWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Kardex.Cd_Produto=@CdProduto")
        End If

        ' CdSisTubulacao is a Byte, so only values 1 to 255 can act as a filter here.
        If CdSisTubulacao <> 0 Then
            If Not indWhere Then
                strSQL.AppendLine("WHERE    ")
                indWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Kardex.Cd_SisTubulacao=@CdSisTubulacao")
        End If

        If CdTipoKardex <> 0 Then
            If Not indWhere Then
                strSQL.AppendLine("WHERE    ")
                indWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Kardex.Cd_TipoKardex=@CdTipoKardex")
        End If

        If CdTipoMovimentoKardex <> 0 Then
            If Not indWhere Then
                strSQL.AppendLine("WHERE    ")
                indWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Kardex.Cd_TipoMovimentoKardex=@CdTipoMovimentoKardex")
        End If

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Same column list, join and checksum as _consultarSQLSelect, but only the Kardex code and
    ''' Cd_PessoaUsuaria filters are offered; the ByRef arguments are only read, so the caller's
    ''' variables keep their values. With both non-zero, the row is picked by the same two columns
    ''' the update and delete texts use.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdKardex As Integer, _
                                           ByRef CdPessoaUsuaria As Integer) As String

        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       Kardex.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       Kardex.Cd_Kardex,")
        strSQL.AppendLine("       Kardex.Cd_Almoxarifado,")
        strSQL.AppendLine("       Kardex.Cd_Produto,")
        strSQL.AppendLine("       Kardex.Cd_SisTubulacao,")
        strSQL.AppendLine("       Kardex.Cd_TipoKardex,")
        strSQL.AppendLine("       Kardex.Cd_TipoMovimentoKardex,")
        strSQL.AppendLine("       Kardex.Dt_Movimento,")
        strSQL.AppendLine("       Kardex.Ic_Sincronizado,")
        strSQL.AppendLine("       Kardex.Qt_Unidade,")
        strSQL.AppendLine("       Kardex.Vl_Unitario,")
        strSQL.AppendLine("       Produto.Nm_Produto,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   Kardex")
        strSQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria ")
        strSQL.AppendLine("       And Produto.Cd_Produto = Kardex.Cd_Produto")

        Dim indWhere As Boolean

        ' Either filter can stand alone: with only CdPessoaUsuaria non-zero, the text returns
        ' every Kardex row of that Cd_PessoaUsuaria, and with both zero it has no WHERE at all.
        If CdKardex <> 0 Then
            If Not indWhere Then
                strSQL.AppendLine("WHERE    ")
                indWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Kardex.Cd_Kardex=@CdKardex")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not indWhere Then
                strSQL.AppendLine("WHERE    ")
                indWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Kardex.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Reads Kardex alone, without the Produto join and without a checksum, so a Kardex row whose
    ''' product has no match in Produto is still returned here while the joined queries above would
    ''' leave it out.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdKardex As Integer, _
                                            ByRef CdPessoaUsuaria As Integer) As String

        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       Kardex.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       Kardex.Cd_Kardex,")
        strSQL.AppendLine("       Kardex.Cd_Almoxarifado,")
        strSQL.AppendLine("       Kardex.Cd_Produto,")
        strSQL.AppendLine("       Kardex.Cd_SisTubulacao,")
        strSQL.AppendLine("       Kardex.Cd_TipoKardex,")
        strSQL.AppendLine("       Kardex.Cd_TipoMovimentoKardex,")
        strSQL.AppendLine("       Kardex.Dt_Movimento,")
        strSQL.AppendLine("       Kardex.Ic_Sincronizado,")
        strSQL.AppendLine("       Kardex.Qt_Unidade,")
        strSQL.AppendLine("       Kardex.Vl_Unitario")
        strSQL.AppendLine("FROM   Kardex")

        Dim indWhere As Boolean

        If CdKardex <> 0 Then
            If Not indWhere Then
                strSQL.AppendLine("WHERE    ")
                indWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Kardex.Cd_Kardex=@CdKardex")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not indWhere Then
                strSQL.AppendLine("WHERE    ")
                indWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Kardex.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return strSQL.ToString

    End Function


    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) over the same Kardex-Produto join used by
    ''' _consultarSQLSelect and _obterSQLSelect, so for an unchanged row under the same filters it
    ''' yields the No_CheckSum those queries returned, and a different value shows that the row or
    ''' its product has changed since.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdKardex As Integer, _
                                            ByRef CdPessoaUsuaria As Integer) As String

        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   Kardex")
        strSQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria ")
        strSQL.AppendLine("       And Produto.Cd_Produto = Kardex.Cd_Produto")

        Dim indWhere As Boolean

        If CdKardex <> 0 Then
            If Not indWhere Then
                strSQL.AppendLine("WHERE    ")
                indWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Kardex.Cd_Kardex=@CdKardex")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not indWhere Then
                strSQL.AppendLine("WHERE    ")
                indWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Kardex.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Insert text with one placeholder per column, named with underscores; Cd_Kardex is a value
    ''' the caller passes in, since nothing in this text generates it, and
    ''' _consultarSQLSelectIdentificador is the method in this class that produces such codes.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("INSERT INTO Kardex")
        strSQL.AppendLine("           (Cd_Almoxarifado")
        strSQL.AppendLine("           ,Cd_Kardex")
        strSQL.AppendLine("           ,Cd_PessoaUsuaria")
        strSQL.AppendLine("           ,Cd_Produto")
        strSQL.AppendLine("           ,Cd_SisTubulacao")
        strSQL.AppendLine("           ,Cd_TipoKardex")
        strSQL.AppendLine("           ,Cd_TipoMovimentoKardex")
        strSQL.AppendLine("           ,Dt_Movimento")
        strSQL.AppendLine("           ,Ic_Sincronizado")
        strSQL.AppendLine("           ,Qt_Unidade")
        strSQL.AppendLine("           ,Vl_Unitario)")
        strSQL.AppendLine("VALUES")
        strSQL.AppendLine("           (@Cd_Almoxarifado")
        strSQL.AppendLine("           ,@Cd_Kardex")
        strSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        strSQL.AppendLine("           ,@Cd_Produto")
        strSQL.AppendLine("           ,@Cd_SisTubulacao")
        strSQL.AppendLine("           ,@Cd_TipoKardex")
        strSQL.AppendLine("           ,@Cd_TipoMovimentoKardex")
        strSQL.AppendLine("           ,@Dt_Movimento")
        strSQL.AppendLine("           ,@Ic_Sincronizado")
        strSQL.AppendLine("           ,@Qt_Unidade")
        strSQL.AppendLine("           ,@Vl_Unitario)")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Rewrites every data column of one Kardex row; Cd_Kardex and Cd_PessoaUsuaria appear only in
    ''' WHERE, so they pick the row and are never changed, and a pair matching nothing updates zero
    ''' rows without raising an error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("Update Kardex")
        strSQL.AppendLine("SET    Cd_Almoxarifado = @Cd_Almoxarifado")
        strSQL.AppendLine("      ,Cd_Produto = @Cd_Produto")
        strSQL.AppendLine("      ,Cd_SisTubulacao = @Cd_SisTubulacao")
        strSQL.AppendLine("      ,Cd_TipoKardex = @Cd_TipoKardex")
        strSQL.AppendLine("      ,Cd_TipoMovimentoKardex = @Cd_TipoMovimentoKardex")
        strSQL.AppendLine("      ,Dt_Movimento = @Dt_Movimento")
        strSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        strSQL.AppendLine("      ,Qt_Unidade = @Qt_Unidade")
        strSQL.AppendLine("      ,Vl_Unitario = @Vl_Unitario")
        strSQL.AppendLine("WHERE  Cd_Kardex = @Cd_Kardex")
        strSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Deletes by the same two-column condition as the update; when the pair matches nothing, zero
    ''' rows are affected and no error is raised.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("DELETE ")
        strSQL.AppendLine("FROM   Kardex")
        strSQL.AppendLine("WHERE  Cd_Kardex = @Cd_Kardex")
        strSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Reads Kardex.Qt_Estoque, a column that neither the insert nor the update text of this class
    ''' writes, for the row chosen by the same two placeholders the update uses.
    ''' </summary>
    Friend Shared Function SelectQtEstoqueAntesAlteracaoSQL() As String

        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("Select Kardex.Qt_Estoque")
        strSQL.AppendLine("From   Kardex")
        strSQL.AppendLine("Where  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Cd_Kardex = @Cd_Kardex")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM over a fixed leading literal and five columns of
    ''' the row: code, movement date, quantity, unit value and product; other columns, such as
    ''' Cd_Almoxarifado, can change without altering it.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("Update Kardex")
        ' The literal and the column order must stay the same as in
        ' _selectValidarCheckSumDeRegistroPAFSQL, because BINARY_CHECKSUM depends on both the
        ' values and their order; changing only one side makes the recomputed value disagree with
        ' every stored one.
        strSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Kardex,Dt_Movimento,Qt_Unidade,Vl_Unitario,Cd_Produto)")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Cd_Kardex = @Cd_Kardex")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Writes the total number of Kardex rows into the CheckSumTabela row named 'Kardex'; the
    ''' subquery has no Cd_PessoaUsuaria filter, so the count covers every user, and if that row is
    ''' missing the update affects nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("UPDATE CheckSumTabela")
        ' Count returns 0 for an empty table rather than Null, so an empty Kardex table stores 0.
        strSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(Cd_Kardex),0) FROM Kardex)")
        strSQL.AppendLine("WHERE  Nm_Tabela = 'Kardex'")

        Return strSQL.ToString

    End Function


    ''' <summary>
    ''' Returns one row whose Qt_DiferencaCheckSum is the current Kardex row count minus the stored
    ''' count, both taken as absolute values; 1500 rows against a stored 1498 gives 2, and 0 means
    ''' the count still matches what _selectUpDateCheckSumDeTabelaPAFSQL last wrote.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim strSQL As New System.Text.StringBuilder

        ' When CheckSumTabela has no 'Kardex' row the subquery yields Null, IsNull turns it into
        ' 0, and the result equals the full row count.
        strSQL.AppendLine("SELECT ABS(IsNull(Count(Cd_Kardex),0)) - ABS(IsNull((SELECT CheckSumTabela.No_CheckSum")
        strSQL.AppendLine("                                                               FROM   CheckSumTabela")
        strSQL.AppendLine("                                                               WHERE  CheckSumTabela.Nm_Tabela = 'Kardex'),0)) As Qt_DiferencaCheckSum")
        strSQL.AppendLine("FROM Kardex")

        Return strSQL.ToString

    End Function


    ''' <summary>
    ''' Recomputes, for one row, the checksum written by _selectUpDateCheckSumDeRegistroPAFSQL and
    ''' subtracts it from the stored value, both as absolute values, so 0 means the two have the
    ''' same magnitude. A row never stamped holds Null, read as 0, and gives minus the recomputed
    ''' magnitude; a pair matching no row gives an empty result instead of a number.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca',Cd_Kardex,Dt_Movimento,Qt_Unidade,Vl_Unitario,Cd_Produto)) As Qt_DiferencaCheckSum")
        strSQL.AppendLine("FROM   Kardex")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Cd_Kardex = @Cd_Kardex")

        Return strSQL.ToString

    End Function

    Friend Shared Function _excluirKardexSemVendaSQL() As String

        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("IF object_id('tempdb..#KardexSemMovidoValido') IS NOT NULL")
        strSQL.AppendLine("DROP TABLE #KardexSemMovidoValido    ")
        strSQL.AppendLine("")

        ' First detach: Abastecimento rows marked both Ic_Baixado and Ic_Afericao lose their
        ' Kardex link; the date test on Dt_Termino is strict, so rows finished on @DtInicial
        ' itself keep theirs.
        strSQL.AppendLine("Update Abastecimento")
        strSQL.AppendLine("Set    Cd_Kardex = Null")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And Ic_Baixado = 1")
        strSQL.AppendLine("       And Ic_Afericao = 1")
        strSQL.AppendLine("       And (not Cd_Kardex Is Null)")
        strSQL.AppendLine("       And Convert(Date,Abastecimento.Dt_Termino) > @DtInicial")
        strSQL.AppendLine("")

        ' Second detach applies to rows with zero litres and zero total under the same strict date
        ' rule; both detaches run before the temp table is filled, so the LEFT JOIN to
        ' Abastecimento below already sees these links as cleared.
        strSQL.AppendLine("Update Abastecimento")
        strSQL.AppendLine("Set    Cd_Kardex = Null")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And Qt_Litros = 0")
        strSQL.AppendLine("       And Vl_Total = 0")
        strSQL.AppendLine("       And (not Cd_Kardex Is Null)")
        strSQL.AppendLine("       And Convert(Date,Abastecimento.Dt_Termino) > @DtInicial")
        strSQL.AppendLine("")

        ' Candidates are type 10 and 20 rows with a positive Qt_Unidade and a movement date after
        ' @DtInicial; each LEFT JOIN paired with an Is Null test keeps a candidate only when no
        ' ItemNotaSaida, ItemNotaEntrada or Abastecimento row points to it.
        strSQL.AppendLine("SELECT  Kardex.Cd_Kardex")
        strSQL.AppendLine("INTO #KardexSemMovidoValido")
        strSQL.AppendLine("FROM     Kardex")
        strSQL.AppendLine("         LEFT JOIN ItemNotaSaida On Kardex.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                And Kardex.Cd_Kardex = ItemNotaSaida.Cd_Kardex")
        strSQL.AppendLine("         LEFT JOIN ItemNotaEntrada On Kardex.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                  And Kardex.Cd_Kardex = ItemNotaEntrada.Cd_Kardex")
        strSQL.AppendLine("         LEFT JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                And Abastecimento.Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("WHERE    Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("         And (Kardex.Cd_TipoMovimentoKardex = 10 OR Kardex.Cd_TipoMovimentoKardex = 20)")
        strSQL.AppendLine("         And Convert(Date,Kardex.Dt_Movimento) > @DtInicial")
        strSQL.AppendLine("         And ItemNotaSaida.Cd_Kardex Is Null")
        strSQL.AppendLine("         And ItemNotaEntrada.Cd_Kardex Is Null")
        strSQL.AppendLine("         And Abastecimento.Cd_Kardex Is Null")
        strSQL.AppendLine("         And IsNull(Abastecimento.Ic_Baixado,0) <> 0")
        strSQL.AppendLine("         And Kardex.Qt_Unidade > 0")

        strSQL.AppendLine("")
        ' The delete repeats the Cd_PessoaUsuaria test, so a code found in the temp table removes
        ' only the row of this Cd_PessoaUsuaria, even though the table holds nothing but the code.
        strSQL.AppendLine("Delete  Kardex ")
        strSQL.AppendLine("Where   Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("        And Cd_Kardex In (Select Cd_Kardex")
        strSQL.AppendLine("                     From   #KardexSemMovidoValido)")

        strSQL.AppendLine("")
        ' The closing drop leaves the session without the temp table once the batch ends.
        strSQL.AppendLine("IF object_id('tempdb..#KardexSemMovidoValido') IS NOT NULL")
        strSQL.AppendLine("DROP TABLE #KardexSemMovidoValido")

        Return strSQL.ToString

    End Function

    Friend Shared Function _consultarMargemContribuicaoSinteticaSQL(ByVal CdPessoaUsuaria As Integer,
                                                                    ByVal DsSerieHD As String,
                                                                    ByVal DtInicial As Date,
                                                                    ByVal DtFinal As Date) As String

        Dim strSQL As New System.Text.StringBuilder

        ' Deleting first makes each run replace the cache rows for this key instead of adding to
        ' them, so repeated runs do not double the totals and rows of other keys stay untouched.
        strSQL.AppendLine("DELETE")
        strSQL.AppendLine("FROM     CacheMargemContribuicao")
        strSQL.AppendLine("WHERE    Id_SerieHD = @DsSerieHD")
        strSQL.AppendLine("")
        ' INSERT without a column list fills the cache columns by position, so the order of the
        ' SELECT list below must match the column order of CacheMargemContribuicao.
        strSQL.AppendLine("INSERT INTO CacheMargemContribuicao")
        strSQL.AppendLine("SELECT   @DsSerieHD As Id_SerieHD,")
        strSQL.AppendLine("         Kardex.Cd_Produto, ")
        strSQL.AppendLine("         Produto.Nm_Produto,")
        strSQL.AppendLine("         GrupoProduto.Nm_GrupoProduto,")
        strSQL.AppendLine("         Sum(Kardex.Qt_Unidade) As Qt_Unidade,")
        ' Averages are weighted: each line is rounded to cents before summing and the sum is
        ' divided by total quantity; 2 units at 5.555 give 11.11 and 3 units at 5.00 give 15.00,
        ' so Vl_VendaMedio is 26.11 / 5 = 5.222.
        strSQL.AppendLine("         Sum(Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,2)) / Sum(Kardex.Qt_Unidade) As Vl_VendaMedio,")
        ' The cost side uses Vl_CustoMedioFinal from the Estoque row matched on product, date and
        ' Kardex type, not a cost stored on the Kardex row itself.
        strSQL.AppendLine("         Sum(Round(Kardex.Qt_Unidade * Estoque.Vl_CustoMedioFinal,2)) / Sum(Kardex.Qt_Unidade) As Vl_CustoMedio,")

        strSQL.AppendLine("         Round(Sum(Round(Kardex.Qt_Unidade * Estoque.Vl_CustoMedioFinal,2)),2) As Vl_TotalCusto,")
        strSQL.AppendLine("         Round(Sum(Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,2)),2) As Vl_TotalVenda, ")

        ' Margin over cost is (sales − cost) / cost × 100, with Null when total cost is 0 so no
        ' division by zero occurs; sales 11.11 and cost 8.00 give 3.11 / 8.00 × 100 = 38.875.
        strSQL.AppendLine("         CASE Round(Sum(Round(Kardex.Qt_Unidade * Estoque.Vl_CustoMedioFinal,2)),2)")
        strSQL.AppendLine("                     WHEN 0 THEN Null")
        strSQL.AppendLine("                     ELSE (Round(Sum(Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,2)),2) - Round(Sum(Round(Kardex.Qt_Unidade * Estoque.Vl_CustoMedioFinal,2)),2)) / Round(Sum(Round(Kardex.Qt_Unidade * Estoque.Vl_CustoMedioFinal,2)),2) * 100")
        strSQL.AppendLine("         END AS Tx_MargemCompra,")

        ' Margin over sales divides the same difference by total sales instead, with Null when
        ' sales total 0; the same figures give 3.11 / 11.11 × 100 ≈ 27.99.
        strSQL.AppendLine("         CASE Round(Sum(Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,2)),2)")
        strSQL.AppendLine("                     WHEN 0 THEN Null")
        strSQL.AppendLine("                     ELSE (Round(Sum(Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,2)),2) - Round(Sum(Round(Kardex.Qt_Unidade * Estoque.Vl_CustoMedioFinal,2)),2)) / Round(Sum(Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,2)),2) * 100")
        strSQL.AppendLine("         END AS Tx_MargemVenda,")

        ' Unit contribution spreads the rounded total difference over the quantity, so 3.11 over 2
        ' units gives 1.555; the column after it keeps the total difference itself.
        strSQL.AppendLine("       	 Round(Sum(Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,2)) - Sum(Round(Kardex.Qt_Unidade * Estoque.Vl_CustoMedioFinal,2)),2) / Sum(Kardex.Qt_Unidade) As Vl_MargemContribuicaoUnitaria,")
        strSQL.AppendLine("         Round(Sum(Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,2)) - Sum(Round(Kardex.Qt_Unidade * Estoque.Vl_CustoMedioFinal,2)),2) As Vl_TotalMargemContribuicao")

        strSQL.AppendLine("FROM     Kardex")
        ' The inner join needs an Estoque row with the same Cd_TipoKardex and exactly the same
        ' Dt_Movimento, so a Kardex row without such a row drops out of every figure of the
        ' report.
        strSQL.AppendLine("         INNER JOIN Estoque ON Estoque.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("		            And Estoque.Cd_Produto = Kardex.Cd_Produto")
        strSQL.AppendLine("		            And Estoque.Dt_Movimento = Kardex.Dt_Movimento")
        strSQL.AppendLine("					And Estoque.Cd_TipoKardex = Kardex.Cd_TipoKardex")
        strSQL.AppendLine("         INNER JOIN Produto On Kardex.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And Kardex.Cd_Produto = Produto.Cd_Produto")
        strSQL.AppendLine("         INNER JOIN GrupoProduto On Produto.Cd_GrupoProduto = GrupoProduto.Cd_GrupoProduto")
        ' ItemNotaSaida and NotaSaida are left-joined only to supply an emission date; Kardex rows
        ' with no note still qualify through their own movement date.
        strSQL.AppendLine("         LEFT JOIN  ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                 AND ItemNotaSaida.Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("         LEFT JOIN  NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        strSQL.AppendLine("                             AND NotaSaida.Cd_TipoNF= ItemNotaSaida.Cd_TipoNF")
        strSQL.AppendLine("         				     AND NotaSaida.No_Nota  = ItemNotaSaida.No_Nota")
        strSQL.AppendLine("WHERE    Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' The period test takes the note emission date when one exists and otherwise the Kardex
        ' date, reduced to a date so times are ignored; Between includes both @DtInicial and
        ' @DtFinal.
        strSQL.AppendLine("         And Convert(Date,IsNull(NotaSaida.Dt_Emissao,Kardex.Dt_Movimento)) Between @DtInicial And @DtFinal")
        ' Only movement type 20 enters the report; the literal is appended to the text itself
        ' rather than passed as a parameter.
        strSQL.AppendLine("         And Kardex.Cd_TipoMovimentoKardex = ").Append(20)
        ' Grouping by group name, product name and code yields one cache row per product for this
        ' key.
        strSQL.AppendLine("GROUP BY GrupoProduto.Nm_GrupoProduto,")
        strSQL.AppendLine("         Produto.Nm_Produto,")
        strSQL.AppendLine("         Kardex.Cd_Produto")
        strSQL.AppendLine("ORDER BY GrupoProduto.Nm_GrupoProduto,")
        strSQL.AppendLine("         Produto.Nm_Produto,")
        strSQL.AppendLine("         Kardex.Cd_Produto")
        strSQL.AppendLine("")

        ' Vl_Soma sums Vl_TotalMargemContribuicao over cache rows with the same key and group name and
        ' repeats it on each product row. The ORDER BY in the INSERT above does not fix the order
        ' here, which is why this select sorts again.
        strSQL.AppendLine("Select   Nm_GrupoProduto,")
        strSQL.AppendLine("         (Select SUM(Soma.Vl_TotalMargemContribuicao)")
        strSQL.AppendLine("       	  FROM   CacheMargemContribuicao As Soma")
        strSQL.AppendLine("       	  WHERE  Soma.Id_SerieHD = CacheMargemContribuicao.Id_SerieHD And Soma.Nm_GrupoProduto = CacheMargemContribuicao.Nm_GrupoProduto) As Vl_Soma,")
        strSQL.AppendLine("         Cd_Produto,")
        strSQL.AppendLine("       	 Nm_Produto,")
        strSQL.AppendLine("       	 Qt_Unidade,")
        strSQL.AppendLine("       	 Vl_TotalMargemContribuicao")
        strSQL.AppendLine("FROM     CacheMargemContribuicao")
        ' Restricting to this key leaves out cache rows written under any other @DsSerieHD value.
        strSQL.AppendLine("WHERE    Id_SerieHD = @DsSerieHD")
        strSQL.AppendLine("ORDER BY Nm_GrupoProduto,")
        strSQL.AppendLine("         Nm_Produto")

        Return strSQL.ToString

    End Function

    Friend Shared Function _consultarMargemContribuicaoAnaliticaSQL(ByVal DsSerieHD As String,
                                                                    ByVal CdProduto As Integer) As String

        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("Select Nm_Produto,")
        strSQL.AppendLine("       Qt_Unidade,")
        strSQL.AppendLine("       Vl_VendaMedio,")
        strSQL.AppendLine("       Vl_CustoMedio,")
        strSQL.AppendLine("       Vl_MargemContribuicaoUnitaria,")
        strSQL.AppendLine("       Vl_TotalVenda,")
        strSQL.AppendLine("       Vl_TotalCusto,")
        strSQL.AppendLine("       Vl_TotalMargemContribuicao,")
        strSQL.AppendLine("       Tx_MargemCompra,")
        strSQL.AppendLine("       Tx_MargemVenda")
        strSQL.AppendLine("FROM   CacheMargemContribuicao")
        strSQL.AppendLine("WHERE  Cd_Produto = @CdProduto")
        strSQL.AppendLine("       And Id_SerieHD = @DsSerieHD")
        strSQL.AppendLine("ORDER BY Nm_GrupoProduto,")
        strSQL.AppendLine("         Nm_Produto")

        Return strSQL.ToString

    End Function

    Friend Shared Function _conferirCalculoEstoqueSQL() As String

        Dim strSQL As New System.Text.StringBuilder

        ' Dropping first lets SELECT INTO create #ConferenciaEstoque even when an earlier run in
        ' the same session left it behind.
        strSQL.AppendLine("IF object_id('tempdb..#ConferenciaEstoque') IS NOT NULL")
        strSQL.AppendLine("DROP TABLE #ConferenciaEstoque")

        strSQL.AppendLine("SELECT Produto.Cd_Produto,")
        strSQL.AppendLine("       Produto.Nm_Produto,")
        ' The opening balance is the Qt_EstoqueFinal of the latest Estoque row strictly before the
        ' start date; a product with no earlier row starts from 0.
        strSQL.AppendLine("      IsNull((SELECT   TOP 1")
        strSQL.AppendLine("                       Estoque.Qt_EstoqueFinal")
        strSQL.AppendLine("               FROM    Estoque")
        strSQL.AppendLine("               WHERE   Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        strSQL.AppendLine("                       And Estoque.Cd_Produto = Produto.Cd_Produto")
        strSQL.AppendLine("                       And Estoque.Dt_Movimento < @DtInicialDeAtualizacao")
        strSQL.AppendLine("               ORDER BY Dt_Movimento Desc),0) As Qt_EstoqueInicial,")

        ' Entries and exits are summed over Estoque rows from the start date through today
        ' inclusive; IsNull turns an empty period into 0, so the comparison in the final filter
        ' never meets Null.
        strSQL.AppendLine("      IsNull((Select   Sum(Estoque.Qt_Entradas)")
        strSQL.AppendLine("               FROM    Estoque")
        strSQL.AppendLine("               WHERE   Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        strSQL.AppendLine("                       And Estoque.Cd_Produto = Produto.Cd_Produto")
        strSQL.AppendLine("                       And Estoque.Dt_Movimento Between @DtInicialDeAtualizacao And Convert(Date,Getdate())),0) As Qt_Entradas,")


        strSQL.AppendLine("      IsNull((Select   Sum(Estoque.Qt_Saidas)")
        strSQL.AppendLine("               FROM    Estoque")
        strSQL.AppendLine("               WHERE   Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        strSQL.AppendLine("                       And Estoque.Cd_Produto = Produto.Cd_Produto")
        strSQL.AppendLine("                       And Estoque.Dt_Movimento Between @DtInicialDeAtualizacao And Convert(Date,Getdate())),0) As Qt_Saidas,")

        strSQL.AppendLine("      IsNull((Select   TOP 1")
        strSQL.AppendLine("                       Estoque.Qt_EstoqueFinal")
        strSQL.AppendLine("               FROM    Estoque")
        strSQL.AppendLine("               WHERE   Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        strSQL.AppendLine("                       And Estoque.Cd_Produto = Produto.Cd_Produto")
        ' Today is Convert(Date, Getdate()), midnight of the current day, so an Estoque row dated
        ' later today with a time part falls outside this bound and outside the sums above.
        strSQL.AppendLine("                       And Estoque.Dt_Movimento <= Convert(Date,Getdate())")
        strSQL.AppendLine("               ORDER BY Dt_Movimento Desc),0) As Qt_EstoqueFinal")

        strSQL.AppendLine("INTO   #ConferenciaEstoque")
        strSQL.AppendLine("FROM   Produto")
        strSQL.AppendLine("WHERE  Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("")

        strSQL.AppendLine("Select *")
        strSQL.AppendLine("FROM   #ConferenciaEstoque")
        ' Worked case: opening 100, entries 50 and exits 30 predict 120; a closing balance of 118
        ' lists the product, while 120 leaves it out.
        strSQL.AppendLine("WHERE  Qt_EstoqueInicial + Qt_Entradas - Qt_Saidas <> Qt_EstoqueFinal")
        strSQL.AppendLine("")

        ' The closing drop, written as a sysobjects name test rather than object_id, removes the
        ' temp table at the end of the batch.
        strSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#ConferenciaEstoque%')")
        strSQL.AppendLine("DROP TABLE #ConferenciaEstoque")
        strSQL.AppendLine("")

        Return strSQL.ToString()

    End Function

    Friend Shared Function _tirarHoraNoLancamentoDoKardexSQL() As String

        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("Update Kardex")
        strSQL.AppendLine("Set    Dt_Movimento = Convert(Date, Dt_Movimento)")
        strSQL.AppendLine("WHERE  Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And Kardex.Dt_Movimento Between @DtInicial And @DtFinal")
        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Deletes Abastecimento rows of one Cd_PessoaUsuaria finished within the range with
    ''' Tp_OrigemRegistro 4 and Ic_Baixado 0; the LEFT JOIN with the IS NULL test keeps any row that
    ''' an ItemCupomFiscal points to.
    ''' </summary>
    Friend Shared Function _excluirAbastecimentoRemanscentePendenteSQL() As String

        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("Delete Abastecimento")
        strSQL.AppendLine("FROM   Abastecimento")
        strSQL.AppendLine("       LEFT JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        strSQL.AppendLine("                 And ItemCupomFiscal.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        strSQL.AppendLine("WHERE Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And Abastecimento.Dt_Termino Between @DtInicial And @DtFinal")
        strSQL.AppendLine("       And Abastecimento.Tp_OrigemRegistro = 4")
        strSQL.AppendLine("       And Abastecimento.Ic_Baixado = 0")
        strSQL.AppendLine("       And ItemCupomFiscal.Cd_Abastecimento IS NULL")
        strSQL.AppendLine("")

        Return strSQL.ToString

    End Function

    Friend Shared Function _excluirKardexDeLancamentoDuplicidadeNoKardexSQL() As String

        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("SELECT   Kardex.Cd_PessoaUsuaria,")
        strSQL.AppendLine("         Kardex.Dt_Movimento,")
        strSQL.AppendLine("         Kardex.Cd_SisTubulacao,")
        strSQL.AppendLine("         Max(Kardex.Cd_Kardex) As Cd_Kardex")
        strSQL.AppendLine("INTO     #KardexDifLmcDuplicidade")
        strSQL.AppendLine("FROM     Kardex")
        strSQL.AppendLine("WHERE    Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' The date test is exact equality, so rows with a time part on that day form no group and
        ' are never deleted by this batch.
        strSQL.AppendLine("         And Kardex.Dt_Movimento = @DtInicial")
        ' Types 11 and 21 fall into the same group, so a type 11 and a type 21 row for one
        ' tubulacao on the same day do not both survive.
        strSQL.AppendLine("         And Kardex.Cd_TipoMovimentoKardex IN (11,21)")
        strSQL.AppendLine("GROUP BY Kardex.Cd_PessoaUsuaria,")
        strSQL.AppendLine("         Kardex.Dt_Movimento,")
        strSQL.AppendLine("         Kardex.Cd_SisTubulacao")
        strSQL.AppendLine("")

        strSQL.AppendLine("Delete   Kardex")
        strSQL.AppendLine("FROM     #KardexDifLmcDuplicidade")
        strSQL.AppendLine("         INNER JOIN Kardex ON Kardex.Cd_PessoaUsuaria = #KardexDifLmcDuplicidade.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And Kardex.Dt_Movimento = #KardexDifLmcDuplicidade.Dt_Movimento")
        ' Cd_SisTubulacao is compared with =, so rows whose Cd_SisTubulacao is Null never match
        ' the join and are all kept.
        strSQL.AppendLine("                    And Kardex.Cd_SisTubulacao = #KardexDifLmcDuplicidade.Cd_SisTubulacao")
        strSQL.AppendLine("WHERE    Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("         And Kardex.Cd_TipoMovimentoKardex IN (11,21)")
        strSQL.AppendLine("         And Kardex.Cd_Kardex <> #KardexDifLmcDuplicidade.Cd_Kardex")

        strSQL.AppendLine("If object_id('tempdb..#KardexDifLmcDuplicidade') is not null")
        strSQL.AppendLine("drop table #KardexDifLmcDuplicidade")
        strSQL.AppendLine("")
        Return strSQL.ToString

    End Function

    Friend Shared Function _excluirRelacaoComKardexDeItemExcluidoSQL() As String
        Dim strSQL As New System.Text.StringBuilder
        strSQL.AppendLine("Update ItemNotaSaida")
        strSQL.AppendLine("Set    Cd_Kardex = Null")
        strSQL.AppendLine("From ItemNotaSaida")
        strSQL.AppendLine("INNER Join NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        strSQL.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        strSQL.AppendLine("WHERE NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("      And NotaSaida.Dt_Emissao = @DtInicial")
        strSQL.AppendLine("      And NotaSaida.No_StatusNFe In (2,3,5)")
        strSQL.AppendLine("      And (Not ItemNotaSaida.Cd_Kardex Is NULL)")
        Return strSQL.ToString
    End Function

    Friend Shared Function _excluirKardexDeAbastecimentoSemAbastecimentoRelacionadoSQL() As String

        Dim strSQL As New System.Text.StringBuilder

        ' Only Kardex rows with no ItemCupomFiscal reference act as targets, and the <> test skips
        ' items whose Cd_Kardex is Null, since a comparison with Null is never true, so those
        ' items keep Null.
        strSQL.AppendLine("Update ItemNotaSaida")
        strSQL.AppendLine("Set    Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("FROM   Kardex")
        strSQL.AppendLine("       INNER JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And Abastecimento.Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And ItemNotaSaida.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        strSQL.AppendLine("       LEFT JOIN  ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                 And ItemCupomFiscal.Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("WHERE  Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And Kardex.Dt_Movimento = @DtInicial")
        strSQL.AppendLine("       And Kardex.Cd_TipoMovimentoKardex = 20")
        strSQL.AppendLine("       And ItemCupomFiscal.Cd_Kardex IS NULL")
        strSQL.AppendLine("       And ItemNotaSaida.Cd_Kardex <> Kardex.Cd_Kardex")
        strSQL.AppendLine("")


        ' A type 20 row of the day is removed only when Abastecimento, ItemNotaSaida and
        ' ItemCupomFiscal all lack a reference to it.
        strSQL.AppendLine("Delete Kardex")
        strSQL.AppendLine("FROM   Kardex")
        strSQL.AppendLine("       LEFT JOIN  Abastecimento ON Abastecimento.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And Abastecimento.Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("       LEFT JOIN  ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And ItemNotaSaida.Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("       LEFT JOIN  ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                 And ItemCupomFiscal.Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("WHERE  Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And Kardex.Dt_Movimento = @DtInicial")
        strSQL.AppendLine("       And Kardex.Cd_TipoMovimentoKardex = 20")
        strSQL.AppendLine("       And Abastecimento.Cd_Kardex IS NULL")
        strSQL.AppendLine("       And ItemNotaSaida.Cd_Kardex IS NULL")
        strSQL.AppendLine("       And ItemCupomFiscal.Cd_Kardex IS NULL")
        strSQL.AppendLine("")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Deletes, over every date of one Cd_PessoaUsuaria, type 13 rows that no ItemTransfEmbalagem
    ''' names as Cd_KardexEntrada and type 23 rows that none names as Cd_KardexBaixa. Each type is
    ''' checked only against its own column, so a type 13 row referenced only through Cd_KardexBaixa
    ''' is still removed.
    ''' </summary>
    Friend Shared Function _ExcluirKardexDeTransferenciaSemItemTransferenciaEmbalagemSQL() As String

        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("Delete Kardex")
        strSQL.AppendLine("FROM   Kardex")
        strSQL.AppendLine("       LEFT JOIN ItemTransfEmbalagem ON ItemTransfEmbalagem.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                 And ItemTransfEmbalagem.Cd_KardexEntrada = Kardex.Cd_Kardex")
        strSQL.AppendLine("WHERE  Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And Kardex.Cd_TipoMovimentoKardex IN(13)")
        strSQL.AppendLine("       And ItemTransfEmbalagem.Cd_KardexEntrada IS NULL")
        strSQL.AppendLine("")

        strSQL.AppendLine("Delete Kardex")
        strSQL.AppendLine("FROM   Kardex")
        strSQL.AppendLine("       LEFT JOIN ItemTransfEmbalagem ON ItemTransfEmbalagem.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                 And ItemTransfEmbalagem.Cd_KardexBaixa = Kardex.Cd_Kardex")
        strSQL.AppendLine("WHERE  Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And Kardex.Cd_TipoMovimentoKardex IN(23)")
        strSQL.AppendLine("       And ItemTransfEmbalagem.Cd_KardexBaixa IS NULL")
        strSQL.AppendLine("")

        Return strSQL.ToString

    End Function

    Friend Shared Function _CorrigirDataDeMovimentoKardexSQL() As String

        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("Update Kardex")
        strSQL.AppendLine("Set    Kardex.Dt_Movimento = CupomFiscal.Dt_Movimento")
        strSQL.AppendLine("FROM   CupomFiscal")
        strSQL.AppendLine("       INNER JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        strSQL.AppendLine("                  And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        strSQL.AppendLine("                  And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        strSQL.AppendLine("       INNER JOIN Kardex ON Kardex.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And Kardex.Cd_Kardex = ItemCupomFiscal.Cd_Kardex")
        strSQL.AppendLine("WHERE  CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' The range is tested on the coupon date, not the Kardex date, so a Kardex row dated
        ' before @DtInicial is still moved when its coupon lies in the range; rows already
        ' agreeing are not rewritten.
        strSQL.AppendLine("       And CupomFiscal.Dt_Movimento >= @DtInicial")
        strSQL.AppendLine("       And CupomFiscal.Dt_Movimento <> Kardex.Dt_Movimento")
        strSQL.AppendLine("")

        strSQL.AppendLine("Update   Kardex")
        strSQL.AppendLine("SET      Dt_Movimento = Convert(Date,NotaSaida.Dt_Emissao),")
        ' Quantity is converted to Numeric(14,3) both in the assignment and in the comparison, so
        ' differences past the third decimal neither trigger an update nor get stored; 10.0004 is
        ' compared and written as 10.000.
        strSQL.AppendLine("         Qt_Unidade = Convert(Numeric(14,3),ItemNotaSaida.Qt_Unidade),")
        strSQL.AppendLine("         Vl_Unitario = ItemNotaSaida.Vl_UnitVenda")
        strSQL.AppendLine("FROM     Kardex")
        strSQL.AppendLine("         INNER JOIN Produto On Kardex.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And Kardex.Cd_Produto = Produto.Cd_Produto")
        strSQL.AppendLine("         INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And ItemNotaSaida.Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("         INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        strSQL.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        ' The Produto and GrupoProduto joins add no column; they only limit the update to rows
        ' whose product and product group exist.
        strSQL.AppendLine("         INNER JOIN GrupoProduto On Produto.Cd_GrupoProduto = GrupoProduto.Cd_GrupoProduto")
        strSQL.AppendLine("WHERE    Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' This range test reads Kardex.Dt_Movimento, so it sees any date the first statement of
        ' the batch has just changed.
        strSQL.AppendLine("         And Kardex.Dt_Movimento >= @DtInicial")
        strSQL.AppendLine("         And Kardex.Cd_tipoMovimentoKardex = 20")
        strSQL.AppendLine("         And (Kardex.Dt_Movimento <> Convert(Date,NotaSaida.Dt_Emissao)")
        strSQL.AppendLine("              Or Kardex.Qt_Unidade <> Convert(Numeric(14,3),ItemNotaSaida.Qt_Unidade)")
        strSQL.AppendLine("              Or Kardex.Vl_Unitario <> ItemNotaSaida.Vl_UnitVenda)")

        Return strSQL.ToString

    End Function


    Friend Shared Function _corrigirErrosNoKardexSQL() As String
        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("-- Excluir as entradas no IcmsStDoKardex (tipo 10) sem relação com item de nota de entrada")
        ' Uses the same filter as the Kardex delete that follows and must run before it, because
        ' it reaches IcmsStDoKardex through the Kardex row; once that row is gone this join can no
        ' longer find its IcmsStDoKardex rows.
        strSQL.AppendLine("DELETE IcmsStDoKardex")
        strSQL.AppendLine("From   Kardex")
        strSQL.AppendLine("       INNER JOIN IcmsStDoKardex ON IcmsStDoKardex.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("	              And IcmsStDoKardex.Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("       INNER JOIN Produto ON Produto.Cd_pessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And Produto.Cd_Produto = Kardex.Cd_Produto")
        strSQL.AppendLine("       LEFT JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                 And ItemNotaEntrada.Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("Where  Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And Kardex.Dt_Movimento >= @DtInicial")
        strSQL.AppendLine("       And ItemNotaEntrada.Cd_Kardex IS NULL")
        strSQL.AppendLine("       And Kardex.Cd_TipoMovimentoKardex = 10")
        ' Both entry deletes skip products with Fl_VendBomba set, so those products keep their
        ' type 10 rows even without a note item.
        strSQL.AppendLine("       And Produto.Fl_VendBomba = 0")
        strSQL.AppendLine("")

        strSQL.AppendLine("-- Excluir as entradas no Kardex (tipo 10) sem relação com item de nota de entrada")
        strSQL.AppendLine("DELETE Kardex")
        strSQL.AppendLine("From   Kardex")
        strSQL.AppendLine("       INNER JOIN Produto ON Produto.Cd_pessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And Produto.Cd_Produto = Kardex.Cd_Produto")
        strSQL.AppendLine("       LEFT JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                 And ItemNotaEntrada.Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("Where  Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And Kardex.Dt_Movimento >= @DtInicial")
        strSQL.AppendLine("       And ItemNotaEntrada.Cd_Kardex IS NULL")
        strSQL.AppendLine("       And Kardex.Cd_TipoMovimentoKardex = 10")
        strSQL.AppendLine("       And Produto.Fl_VendBomba = 0")
        strSQL.AppendLine("")

        strSQL.AppendLine("--Excluir as saida no Kardex (tipo 20) sem relação com item de nota de saida ou abastecimento")
        ' This delete has no upper date bound, unlike the later delete of unreferenced type 20
        ' rows, which stops at yesterday.
        strSQL.AppendLine("DELETE Kardex")
        strSQL.AppendLine("From   Kardex")
        strSQL.AppendLine("       LEFT JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                 And ItemNotaSaida.Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("	   LEFT JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                              And Abastecimento.Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("       LEFT JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                 And ItemCupomFiscal.Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("Where  Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And Kardex.Dt_Movimento >= @DtInicial")
        strSQL.AppendLine("       And ItemNotaSaida.Cd_Kardex IS NULL")
        strSQL.AppendLine("	   And Abastecimento.Cd_Kardex IS NULL")
        strSQL.AppendLine("	   And ItemCupomFiscal.Cd_Kardex IS NULL")
        strSQL.AppendLine("       And Kardex.Cd_TipoMovimentoKardex = 20")

        strSQL.AppendLine("-- Transfere o Cd_Kardex de abastecimento para o item da nota, caso Cd_Kardex = NULL")

        ' Filling Null links from Abastecimento runs before the status 2, 3, 5 clearing below, so
        ' an item of such a note that has just received a link loses it again in the next
        ' statement.
        strSQL.AppendLine("UPDATE ItemNotaSaida")
        strSQL.AppendLine("SET    Cd_Kardex = Abastecimento.Cd_Kardex")
        strSQL.AppendLine("FROM   ItemNotaSaida")
        strSQL.AppendLine("       INNER JOIN NotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        strSQL.AppendLine("                  And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        strSQL.AppendLine("       INNER JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And Abastecimento.Cd_Abastecimento = ItemNotaSaida.Cd_Abastecimento")
        strSQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And NotaSaida.Dt_Emissao >= @DtInicial")
        strSQL.AppendLine("       And ItemNotaSaida.Cd_Abastecimento IS NOT NULL")
        strSQL.AppendLine("       And ItemNotaSaida.Cd_Kardex IS NULL")
        strSQL.AppendLine("")

        strSQL.AppendLine("-- Apaga Cd_Abastecimento e Cd_Kardex se a nota for cancelada, denegada ou inutilizada")
        ' Clears both links, but only on items that still hold a Kardex link; an item with only a
        ' Cd_Abastecimento keeps it.
        strSQL.AppendLine("Update ItemNotaSaida")
        strSQL.AppendLine("SET    Cd_Abastecimento = NULL,")
        strSQL.AppendLine("       Cd_Kardex = Null")

        strSQL.AppendLine("FROM   ItemNotaSaida")
        strSQL.AppendLine("       INNER JOIN NotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        strSQL.AppendLine("                            And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        strSQL.AppendLine("                            And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        strSQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And NotaSaida.Dt_Emissao >= @DtInicial")
        strSQL.AppendLine("       And ItemNotaSaida.Cd_Kardex IS NOT NULL")
        strSQL.AppendLine("       And NotaSaida.No_StatusNFe IN (2,3,5)")

        strSQL.AppendLine("")
        strSQL.AppendLine("-- Corrige código de produto no Kardex, diferente do item de nota de entrada")
        ' Entry rows take the product code of their note item; only type 10 rows linked through
        ' ItemNotaEntrada.Cd_Kardex and whose current product is not marked Fl_VendBomba are
        ' changed.
        strSQL.AppendLine("UPDATE Kardex")
        strSQL.AppendLine("SET    Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        strSQL.AppendLine("From   Kardex")
        strSQL.AppendLine("       INNER JOIN Produto ON Produto.Cd_pessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And Produto.Cd_Produto = Kardex.Cd_Produto")
        strSQL.AppendLine("       INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And ItemNotaEntrada.Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("Where  Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And Kardex.Dt_Movimento >= @DtInicial")
        strSQL.AppendLine("       And Kardex.Cd_TipoMovimentoKardex = 10")
        strSQL.AppendLine("       And Kardex.Cd_Produto <> ItemNotaEntrada.Cd_ProdutoItem")
        strSQL.AppendLine("       And Produto.Fl_VendBomba = 0")
        strSQL.AppendLine("")

        strSQL.AppendLine("Update ItemNotaEntrada")
        ' The final unit cost is the item's landed total divided by quantity: item total plus IPI
        ' and ICMS ST, minus the general discount share and plus the general surcharge share, each
        ' times quantity, minus the item discount and the percentage discount, plus
        ' Vl_DespesaTotal whole and freight times quantity. Total 100, IPI 5, ST 10, qty 10,
        ' shares 0.5 and 0.2, item discount 3, rate 2, expenses 4, freight 0.1 give
        ' (100+5+10−5+2−3−2+4+1)/10 = 11.2.
        strSQL.AppendLine("SET    Vl_UnitFinal = (Vl_TotalItem + Vl_IpiItem + Vl_IcmsStItem - (Qt_UnidadeItem * Vl_RateioDescontoGeral) +")
        strSQL.AppendLine("                      (Qt_UnidadeItem * Vl_RateioAcrescimoGeral) - Vl_DescontoItem - (Vl_TotalItem * Tx_DescontoItem / 100) + Vl_DespesaTotal + (ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_Frete)) / Qt_UnidadeItem")
        strSQL.AppendLine("FROM   NotaEntrada")
        strSQL.AppendLine("       INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        strSQL.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And NotaEntrada.Dt_Emissao >= @DtInicial")
        ' The Qt_UnidadeItem > 0 test keeps the division away from zero, and items whose stored
        ' value already equals the formula are not rewritten; zero-quantity items are set to 0 by
        ' the next statement.
        strSQL.AppendLine("       And Qt_UnidadeItem > 0")
        strSQL.AppendLine("       And Vl_UnitFinal <> (Vl_TotalItem + Vl_IpiItem + Vl_IcmsStItem - (Qt_UnidadeItem * Vl_RateioDescontoGeral) +")
        strSQL.AppendLine("                           (Qt_UnidadeItem * Vl_RateioAcrescimoGeral) - Vl_DescontoItem - (Vl_TotalItem * Tx_DescontoItem / 100) + Vl_DespesaTotal + (ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_Frete)) / Qt_UnidadeItem")

        strSQL.AppendLine("")
        strSQL.AppendLine("Update ItemNotaEntrada")
        strSQL.AppendLine("SET    Vl_UnitFinal = 0")
        strSQL.AppendLine("FROM   NotaEntrada")
        strSQL.AppendLine("       INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        strSQL.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And NotaEntrada.Dt_Emissao >= @DtInicial")
        strSQL.AppendLine("       And Qt_UnidadeItem = 0")
        strSQL.AppendLine("       And Vl_UnitFinal <> 0")

        strSQL.AppendLine("")
        strSQL.AppendLine("Update Kardex")
        ' Runs after the unit cost is recomputed so Kardex picks up the fresh Vl_UnitFinal, with 0
        ' instead when Cd_Operacao is 20 or 32. It has no movement type or Fl_VendBomba test, so
        ' it covers every Kardex row linked from an entry note item in the range.
        strSQL.AppendLine("SET    Vl_Unitario = (Case When Cd_Operacao = ").Append(20).Append(" Or Cd_Operacao = ").Append(32).Append(" Then 0")
        strSQL.AppendLine("                           Else ItemNotaEntrada.Vl_UnitFinal")
        strSQL.AppendLine("                      End)")
        strSQL.AppendLine("FROM   ItemNotaEntrada")
        strSQL.AppendLine("       INNER JOIN Kardex ON Kardex.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And Kardex.Cd_Kardex = ItemNotaEntrada.Cd_Kardex")
        strSQL.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And Kardex.Dt_Movimento >= @DtInicial")
        strSQL.AppendLine("       And Kardex.Vl_Unitario <> (Case When Cd_Operacao = ").Append(20).Append(" Or Cd_Operacao = ").Append(32).Append(" Then 0")
        strSQL.AppendLine("                                       Else ItemNotaEntrada.Vl_UnitFinal")
        strSQL.AppendLine("                                  End)")

        strSQL.AppendLine("")
        strSQL.AppendLine("-- Quantidade Diferente entre Kardex e item nota de entrada")

        strSQL.AppendLine("UPDATE Kardex")
        strSQL.AppendLine("SET    Qt_Unidade = ItemNotaEntrada.Qt_UnidadeItem")
        strSQL.AppendLine("From   Kardex")
        strSQL.AppendLine("       INNER JOIN Produto ON Produto.Cd_pessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And Produto.Cd_Produto = Kardex.Cd_Produto")
        strSQL.AppendLine("       INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And ItemNotaEntrada.Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("Where  Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And Kardex.Dt_Movimento >= @DtInicial")
        strSQL.AppendLine("       And Kardex.Cd_TipoMovimentoKardex = 10")
        ' Quantity is compared exactly, so any difference between the Kardex row and its note
        ' item, however small, is rewritten, unlike the 0.1 tolerance used for coupon items below.
        strSQL.AppendLine("       And Kardex.Qt_Unidade <> ItemNotaEntrada.Qt_UnidadeItem")
        strSQL.AppendLine("       And Produto.Fl_VendBomba = 0")
        strSQL.AppendLine("")

        strSQL.AppendLine("-- Coloca NULL no número do Kardex se Cupom Fiscal ou Item tiver sido cancelado")
        ' Unlinks items when either the coupon or the item has a non-zero Ic_Excluido, and runs
        ' before the delete below so the Kardex rows those items pointed to can become
        ' unreferenced and be removed there.
        strSQL.AppendLine("UPDATE ItemCupomFiscal")
        strSQL.AppendLine("SET    Cd_Kardex = NULL")
        strSQL.AppendLine("FROM   ItemCupomFiscal")
        strSQL.AppendLine("       INNER JOIN CupomFiscal ON CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        strSQL.AppendLine("                 And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        strSQL.AppendLine("                 And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        strSQL.AppendLine("                 And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        strSQL.AppendLine("WHERE  CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And CupomFiscal.Dt_Movimento >= @DtInicial")
        strSQL.AppendLine("       And (CupomFiscal.Ic_Excluido <> 0 Or ItemCupomFiscal.Ic_Excluido <> 0)")
        strSQL.AppendLine("       And (Not ItemCupomFiscal.Cd_Kardex IS NULL)")
        strSQL.AppendLine("")

        strSQL.AppendLine("-- Excluir Kardex de venda, sem referencia em ItemCupomFiscal e ItemNotaSaida")
        strSQL.AppendLine("DELETE Kardex")
        strSQL.AppendLine("FROM   Kardex")
        strSQL.AppendLine("       LEFT JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                And ItemCupomFiscal.Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("       LEFT JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                And ItemNotaSaida.Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("       LEFT JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                And Abastecimento.Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("WHERE  Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' The window ends at yesterday's date, a midnight value, so rows of the current day are
        ' kept, and so is a row dated yesterday with a time after midnight.
        strSQL.AppendLine("       And Kardex.Dt_Movimento Between @DtInicial  And DateAdd(Day,-1,Convert(Date,Getdate()))")
        strSQL.AppendLine("       And (ItemCupomFiscal.Cd_Kardex IS NULL) ")
        strSQL.AppendLine("       And (ItemNotaSaida.Cd_Kardex IS NULL)")
        strSQL.AppendLine("       And (Abastecimento.Cd_Kardex IS NULL)")
        strSQL.AppendLine("       And Kardex.Cd_TipoMovimentoKardex = 20")

        strSQL.AppendLine("")
        strSQL.AppendLine("-- Corrige quantidade no Kardex")
        strSQL.AppendLine("UPDATE Kardex")
        strSQL.AppendLine("SET    Qt_Unidade = ItemCupomFiscal.Qt_Unidade")
        strSQL.AppendLine("FROM   ItemCupomFiscal")
        strSQL.AppendLine("       INNER JOIN CupomFiscal ON CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        strSQL.AppendLine("                 And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        strSQL.AppendLine("                 And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        strSQL.AppendLine("                 And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        strSQL.AppendLine("       INNER JOIN Kardex ON Kardex.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        strSQL.AppendLine("                 And Kardex.Cd_Kardex = ItemCupomFiscal.Cd_Kardex")
        strSQL.AppendLine("WHERE  CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And CupomFiscal.Dt_Movimento >= @DtInicial")
        ' Only differences above 0.1 are corrected: a Kardex quantity of 20.00 against a coupon
        ' item of 20.05 is left alone, against 20.20 it becomes 20.20.
        strSQL.AppendLine("       And Abs(Kardex.Qt_Unidade - ItemCupomFiscal.Qt_Unidade) > 0.1")

        strSQL.AppendLine("")
        strSQL.AppendLine("-- Corrige o código do produto")
        strSQL.AppendLine("UPDATE Kardex")
        strSQL.AppendLine("SET    Cd_Produto = ItemCupomFiscal.Cd_Produto")
        strSQL.AppendLine("FROM   ItemCupomFiscal")
        strSQL.AppendLine("       INNER JOIN CupomFiscal ON CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        strSQL.AppendLine("                 And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        strSQL.AppendLine("                 And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        strSQL.AppendLine("                 And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        strSQL.AppendLine("       INNER JOIN Kardex ON Kardex.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        strSQL.AppendLine("                 And Kardex.Cd_Kardex = ItemCupomFiscal.Cd_Kardex")
        strSQL.AppendLine("WHERE  CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And CupomFiscal.Dt_Movimento >= @DtInicial")
        ' Coupon-linked rows take the item's product code whatever their movement type and with no
        ' Fl_VendBomba test, unlike the product fix for note-linked entry rows above.
        strSQL.AppendLine("       And Kardex.Cd_Produto <> ItemCupomFiscal.Cd_Produto")
        strSQL.AppendLine("")

        Return strSQL.ToString

    End Function


    ''' <summary>
    ''' Counts Kardex rows of one product referenced by ItemNotaSaida; through the inner join a
    ''' Kardex row referenced by two items counts twice, and a product with no such row still
    ''' returns a single row holding 0.
    ''' </summary>
    Friend Shared Function _vericarSeExisteKardexParaProdutoSQL() As String
        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("SELECT IsNull(Count(Kardex.Cd_Kardex),0) As QtKardex")
        strSQL.AppendLine("FROM   Kardex")
        strSQL.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                               AND ItemNotaSaida.Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("WHERE  Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       AND Kardex.Cd_Produto = @CdProduto")
        Return strSQL.ToString
    End Function

    Friend Shared Function _perdasESobrasDoKardex() As String

        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("SELECT Kardex.*")
        strSQL.AppendLine("FROM   Kardex")
        strSQL.AppendLine("       INNER JOIN Produto On Kardex.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And Kardex.Cd_Produto = Produto.Cd_Produto")
        strSQL.AppendLine("       LEFT JOIN  ProdutoEmInventarioDeEstoque ON ProdutoEmInventarioDeEstoque.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And ProdutoEmInventarioDeEstoque.Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("WHERE  Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And Kardex.Cd_TipoMovimentoKardex In(11, 14, 21, 24)")
        strSQL.AppendLine("       And Convert(Date,Kardex.Dt_Movimento) = @DtEmissao")
        strSQL.AppendLine("       And Produto.Fl_VendBomba = 1")
        strSQL.AppendLine("       And ProdutoEmInventarioDeEstoque.Cd_Kardex IS NULL")
        strSQL.AppendLine("")

        Return strSQL.ToString()

    End Function

    Friend Shared Function _excluirKardexDasDiferencasDoLmcSQL() As String
        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("DELETE Kardex")
        strSQL.AppendLine("FROM   Kardex")
        strSQL.AppendLine("       INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                         AND Produto.Cd_Produto = Kardex.Cd_Produto")
        strSQL.AppendLine("WHERE  Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       AND (Kardex.Cd_TipoMovimentoKardex = 11 Or Kardex.Cd_TipoMovimentoKardex = 21)")
        strSQL.AppendLine("       AND Convert(Date,Kardex.Dt_Movimento) = @DtLmc")
        strSQL.AppendLine("       AND Produto.Fl_VendBomba = 1")
        strSQL.AppendLine("")

        Return strSQL.ToString
    End Function

    Friend Shared Function _comprasNoKardexSQL() As String

        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("SELECT IsNull(Sum(Qt_Unidade),0) As SomaDeQt_Unidade")
        strSQL.AppendLine("FROM   Kardex")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And Cd_TipoMovimentoKardex = 10")
        strSQL.AppendLine("       And Dt_Movimento = @DtLmc")
        strSQL.AppendLine("       And Cd_Produto =@CdProduto")
        strSQL.AppendLine("")

        Return strSQL.ToString()

    End Function

    ''' <summary>
    ''' Same filter as _perdasESobrasDoKardex, but returns only the listed Kardex columns plus
    ''' Nm_Produto from the Produto join, and, unlike the select queries at the top of this class,
    ''' carries no checksum column.
    ''' </summary>
    Friend Shared Function _perdasESobrasDoKardexSQL() As String

        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       Kardex.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       Kardex.Cd_Kardex,")
        strSQL.AppendLine("       Kardex.Cd_Almoxarifado,")
        strSQL.AppendLine("       Kardex.Cd_Produto,")
        strSQL.AppendLine("       Kardex.Cd_SisTubulacao,")
        strSQL.AppendLine("       Kardex.Cd_TipoKardex,")
        strSQL.AppendLine("       Kardex.Cd_TipoMovimentoKardex,")
        strSQL.AppendLine("       Kardex.Dt_Movimento,")
        strSQL.AppendLine("       Kardex.Ic_Sincronizado,")
        strSQL.AppendLine("       Kardex.Qt_Unidade,")
        strSQL.AppendLine("       Kardex.Vl_Unitario,")
        strSQL.AppendLine("       Produto.Nm_Produto")
        strSQL.AppendLine("FROM   Kardex")
        strSQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And Produto.Cd_Produto = Kardex.Cd_Produto")
        strSQL.AppendLine("       LEFT JOIN  ProdutoEmInventarioDeEstoque ON ProdutoEmInventarioDeEstoque.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And ProdutoEmInventarioDeEstoque.Cd_Kardex = Kardex.Cd_Kardex")
        strSQL.AppendLine("WHERE  Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And Kardex.Cd_TipoMovimentoKardex In(11, 14, 21, 24)")
        strSQL.AppendLine("       And Convert(Date,Kardex.Dt_Movimento) = @DtEmissao")
        strSQL.AppendLine("       And Produto.Fl_VendBomba = 1")
        strSQL.AppendLine("       And ProdutoEmInventarioDeEstoque.Cd_Kardex IS NULL")

        Return strSQL.ToString

    End Function

End Class
