Friend Class BrindeConcedidoDALSQL
    ''' <summary>
    ''' Gera instruções SQL de SELECT do identificador da tabela BrindeConcedido
    ''' </summary>
    ''' <returns>String com instruções SQL de SELECT do identificador da tabela BrindeConcedido</returns>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New System.Text.StringBuilder

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Retorna o sql de consulta da tabela  BrindeConcedido
    ''' </summary>
    ''' <returns>String do sql</returns>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdBrindeConcedido As Integer = 0,
                                               Optional ByVal CdPessoaUsuaria As Integer = 0,
                                               Optional ByVal CdPromocao As Integer = 0,
                                               Optional ByVal CdTipoNF As Integer = 0,
                                               Optional ByVal NoNota As Integer = 0) As String
        Dim sql As New System.Text.StringBuilder
        ' Starts as False, the Visual Basic default, and becomes True once WHERE is written, so
        ' the first nonzero filter opens the clause and each later one is prefixed with And. For
        ' example, CdPessoaUsuaria = 5 and CdPromocao = 3 with the rest 0 yields WHERE
        ' BrindeConcedido.Cd_PessoaUsuaria=@CdPessoaUsuaria And
        ' BrindeConcedido.Cd_Promocao=@CdPromocao. Each fragment sits on its own line because
        ' AppendLine adds a line break, which SQL treats as whitespace.
        Dim flgCondicao As Boolean
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BrindeConcedido.Cd_Brinde,")
        sql.AppendLine("       BrindeConcedido.Cd_BrindeConcedido,")
        sql.AppendLine("       BrindeConcedido.Cd_PessoaUsuaria,")
        sql.AppendLine("       BrindeConcedido.Cd_Produto,")
        sql.AppendLine("       BrindeConcedido.Cd_Promocao,")
        sql.AppendLine("       BrindeConcedido.Dt_Emissao,")
        sql.AppendLine("       BrindeConcedido.Ic_Sincronizado,")
        sql.AppendLine("       BrindeConcedido.No_CupomFiscal,")
        sql.AppendLine("       BrindeConcedido.No_Impressora,")
        sql.AppendLine("       BrindeConcedido.Qt_Brinde,")
        sql.AppendLine("       BrindeConcedido.Qt_Produto,")
        sql.AppendLine("       BrindeConcedido.Qt_Brinde,")
        sql.AppendLine("       BrindeConcedido.Qt_Produto,")
        sql.AppendLine("       BrindeConcedido.Cd_TipoNF,")
        sql.AppendLine("       BrindeConcedido.No_Nota,")
        sql.AppendLine("       Brinde.Nm_Brinde,")
        sql.AppendLine("       Produto.Nm_Produto,")
        ' No_CheckSum is a checksum of the row's column values under this same FROM and joins;
        ' _obterNoCheckSumSQLSelect repeats exactly these joins, so a value read here can be
        ' compared with a fresh one from that method for the same keys.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   BrindeConcedido")
        ' Both joins match on Cd_PessoaUsuaria as well as the code, so gift and product codes are
        ' resolved within the same usuária, and a BrindeConcedido row whose Brinde or Produto is
        ' missing is dropped from the result.
        sql.AppendLine("       INNER JOIN Brinde On Brinde.Cd_PessoaUsuaria = BrindeConcedido.Cd_PessoaUsuaria")
        sql.AppendLine("                           And Brinde.Cd_Brinde = BrindeConcedido.Cd_Brinde")
        sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = BrindeConcedido.Cd_PessoaUsuaria ")
        sql.AppendLine("                         And Produto.Cd_Produto = BrindeConcedido.Cd_Produto")
        ' A LEFT JOIN, so rows whose Cd_TipoNF and No_Nota match no NotaSaida for that usuária
        ' still appear.
        sql.AppendLine("       LEFT JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = BrindeConcedido.Cd_PessoaUsuaria")
        sql.AppendLine("                           And NotaSaida.Cd_TipoNF = BrindeConcedido.Cd_TipoNF")
        sql.AppendLine("                           And NotaSaida.No_Nota = BrindeConcedido.No_Nota")

        ' Zero means no filter for every argument, so a real code of 0 cannot be searched for;
        ' with all defaults no WHERE is written and the query returns every row of every usuária.
        If CdBrindeConcedido <> 0 Then
            If flgCondicao = False Then
                sql.AppendLine("WHERE    ")
                flgCondicao = True
            Else
                sql.AppendLine("         And ")
            End If
            ' The placeholder has no underscore, so the caller must add @CdBrindeConcedido, not
            ' the @Cd_BrindeConcedido used by the insert, update and delete texts.
            sql.AppendLine("BrindeConcedido.Cd_BrindeConcedido=@CdBrindeConcedido")
        End If

        If CdPessoaUsuaria <> 0 Then
            If flgCondicao = False Then
                sql.AppendLine("WHERE    ")
                flgCondicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("BrindeConcedido.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdPromocao <> 0 Then
            If flgCondicao = False Then
                sql.AppendLine("WHERE    ")
                flgCondicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("BrindeConcedido.Cd_Promocao=@CdPromocao")
        End If

        ' Cd_TipoNF and No_Nota are independent filters: passing only NoNota matches that note
        ' number under any note type.
        If CdTipoNF <> 0 Then
            If flgCondicao = False Then
                sql.AppendLine("WHERE    ")
                flgCondicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("BrindeConcedido.Cd_TipoNF=@CdTipoNF")
        End If

        If NoNota <> 0 Then
            If flgCondicao = False Then
                sql.AppendLine("WHERE    ")
                flgCondicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("BrindeConcedido.No_Nota=@NoNota")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Gera instruções SQL de SELECT da tabela BrindeConcedido
    ''' </summary>
    ''' <returns>String com instruções SQL de SELECT da tabela BrindeConcedido</returns>
    Friend Shared Function _obterSQLSelect(ByRef CdBrindeConcedido As Integer, ByRef CdPessoaUsuaria As Integer) As String
        ' Uses the same column list and joins as _consultarSQLSelect but filters only by the two
        ' key arguments, which are only read even though they are passed ByRef; with both 0 no
        ' WHERE is written and all rows come back.
        Dim sql As New System.Text.StringBuilder
        Dim flgCondicao As Boolean
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BrindeConcedido.Cd_Brinde,")
        sql.AppendLine("       BrindeConcedido.Cd_BrindeConcedido,")
        sql.AppendLine("       BrindeConcedido.Cd_PessoaUsuaria,")
        sql.AppendLine("       BrindeConcedido.Cd_Produto,")
        sql.AppendLine("       BrindeConcedido.Cd_Promocao,")
        sql.AppendLine("       BrindeConcedido.Dt_Emissao,")
        sql.AppendLine("       BrindeConcedido.Ic_Sincronizado,")
        sql.AppendLine("       BrindeConcedido.No_CupomFiscal,")
        sql.AppendLine("       BrindeConcedido.No_Impressora,")
        sql.AppendLine("       BrindeConcedido.Qt_Brinde,")
        sql.AppendLine("       BrindeConcedido.Qt_Produto,")
        sql.AppendLine("       BrindeConcedido.Cd_TipoNF,")
        sql.AppendLine("       BrindeConcedido.No_Nota,")
        sql.AppendLine("       Brinde.Nm_Brinde,")
        sql.AppendLine("       Produto.Nm_Produto,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   BrindeConcedido")
        sql.AppendLine("       INNER JOIN Brinde On Brinde.Cd_PessoaUsuaria = BrindeConcedido.Cd_PessoaUsuaria")
        sql.AppendLine("                           And Brinde.Cd_Brinde = BrindeConcedido.Cd_Brinde")
        sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = BrindeConcedido.Cd_PessoaUsuaria ")
        sql.AppendLine("       And Produto.Cd_Produto = BrindeConcedido.Cd_Produto")
        sql.AppendLine("       LEFT JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = BrindeConcedido.Cd_PessoaUsuaria")
        sql.AppendLine("                           And NotaSaida.Cd_TipoNF = BrindeConcedido.Cd_TipoNF")
        sql.AppendLine("                           And NotaSaida.No_Nota = BrindeConcedido.No_Nota")

        ' The condition on CdBrindeConcedido is tested before CdPessoaUsuaria, so when both are
        ' nonzero it takes the WHERE and the usuária filter takes the And.
        If CdBrindeConcedido <> 0 Then
            If flgCondicao = False Then
                sql.AppendLine("WHERE    ")
                flgCondicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("BrindeConcedido.Cd_BrindeConcedido=@CdBrindeConcedido")
        End If

        If CdPessoaUsuaria <> 0 Then
            If flgCondicao = False Then
                sql.AppendLine("WHERE    ")
                flgCondicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("BrindeConcedido.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Gera as instruções SQL que retornam uma lista de brindes concedidos a partir de uma nota de saída.
    ''' </summary>
    ''' <returns>String com instruções SQL de SELECT que retorna uma lista de brindes concedidos a partir de uma nota de saída.</returns>
    Friend Shared Function _consultarBrindeConcedidoSQL() As String
        ' Returns the gifts granted on one output note; the WHERE has no optional parts, so the
        ' caller must always supply @CdPessoaUsuaria, @CdTipoNF and @NoNota. The inner joins on
        ' NotaSaida, Brinde and Promocao drop any gift whose note, gift or promotion row is
        ' missing for that usuária.
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("SELECT BrindeConcedido.Cd_BrindeConcedido,")
        sql.AppendLine("       BrindeConcedido.Cd_Brinde,")
        sql.AppendLine("       NotaSaida.Cd_TipoNF,")
        sql.AppendLine("       NotaSaida.No_Nota,")
        sql.AppendLine("       NotaSaida.Dt_Emissao,")
        sql.AppendLine("       Brinde.Nm_Brinde,")
        sql.AppendLine("       BrindeConcedido.Qt_Brinde,")
        sql.AppendLine("       BrindeConcedido.Ic_ImprimirUmaUnidadePorRelatorio,")
        ' Splits Ds_TextoCupomPromocao into five 48-character lines starting at positions 1, 49,
        ' 97, 145 and 193, each start being the previous one plus 48. Characters after position
        ' 240 are not returned, and a text shorter than a chunk's start gives an empty string for
        ' that line.
        sql.AppendLine("       SUBSTRING(Promocao.Ds_TextoCupomPromocao,001,48) As Ds_TextoCupomPromocaoLinha1,")
        sql.AppendLine("       SUBSTRING(Promocao.Ds_TextoCupomPromocao,049,48) As Ds_TextoCupomPromocaoLinha2,")
        sql.AppendLine("       SUBSTRING(Promocao.Ds_TextoCupomPromocao,097,48) As Ds_TextoCupomPromocaoLinha3,")
        sql.AppendLine("       SUBSTRING(Promocao.Ds_TextoCupomPromocao,145,48) As Ds_TextoCupomPromocaoLinha4,")
        sql.AppendLine("       SUBSTRING(Promocao.Ds_TextoCupomPromocao,193,48) As Ds_TextoCupomPromocaoLinha5,")
        sql.AppendLine("       Promocao.Qt_DiasLimiteResgate,")
        sql.AppendLine("       Promocao.No_TipoPromocao,")
        ' Dt_Validade is the note's emission date plus Qt_DiasLimiteResgate days; a null day count
        ' counts as 0, so the validity then equals the emission date. For example, with 30 days
        ' the validity falls 30 days after NotaSaida.Dt_Emissao, not after
        ' BrindeConcedido.Dt_Emissao.
        sql.AppendLine("       DATEADD(day,IsNull(Promocao.Qt_DiasLimiteResgate,0),NotaSaida.Dt_Emissao) As Dt_Validade,")
        ' A promotion without a conversion value yields 0 instead of null.
        sql.AppendLine("       IsNull(Promocao.Vl_ConversaoEmReais,0) As Vl_ConversaoEmReais")
        sql.AppendLine("FROM   BrindeConcedido")
        sql.AppendLine("       INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = BrindeConcedido.Cd_PessoaUsuaria")
        sql.AppendLine("                  And NotaSaida.Cd_TipoNF = BrindeConcedido.Cd_TipoNF")
        sql.AppendLine("                  And NotaSaida.No_Nota = BrindeConcedido.No_Nota")
        sql.AppendLine("       INNER JOIN Brinde ON Brinde.Cd_PessoaUsuaria = BrindeConcedido.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Brinde.Cd_Brinde = BrindeConcedido.Cd_Brinde")
        sql.AppendLine("       INNER JOIN Promocao ON Promocao.Cd_PessoaUsuaria = BrindeConcedido.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Promocao.Cd_Promocao = BrindeConcedido.Cd_Promocao")
        sql.AppendLine("Where  BrindeConcedido.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        sql.AppendLine("       And BrindeConcedido.Cd_TipoNF =@CdTipoNF")
        sql.AppendLine("       And BrindeConcedido.No_Nota =@NoNota")
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Gera instruções SQL de SELECT da tabela BrindeConcedido para retorno da coluna de existencia da tabela BrindeConcedido
    ''' </summary>
    ''' <returns>String com instruções SQL de SELECT da tabela BrindeConcedido para retorno da coluna de existencia da tabela BrindeConcedido</returns>
    Friend Shared Function _existeSQLSelect(ByRef CdBrindeConcedido As Integer, ByRef CdPessoaUsuaria As Integer) As String
        ' Reads only BrindeConcedido, with no joins and no checksum column, so a row is found here
        ' even when its Brinde or Produto row is missing and the joined selects would drop it. The
        ' key filters work as in _obterSQLSelect, and with both arguments 0 every row is returned.
        Dim sql As New System.Text.StringBuilder
        Dim flgCondicao As Boolean
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BrindeConcedido.Cd_PessoaUsuaria,")
        sql.AppendLine("       BrindeConcedido.Cd_Brinde,")
        sql.AppendLine("       BrindeConcedido.Cd_BrindeConcedido,")
        sql.AppendLine("       BrindeConcedido.Cd_Produto,")
        sql.AppendLine("       BrindeConcedido.Cd_Promocao,")
        sql.AppendLine("       BrindeConcedido.Dt_Emissao,")
        sql.AppendLine("       BrindeConcedido.Ic_Sincronizado,")
        sql.AppendLine("       BrindeConcedido.No_CupomFiscal,")
        sql.AppendLine("       BrindeConcedido.No_Impressora,")
        sql.AppendLine("       BrindeConcedido.Qt_Brinde,")
        sql.AppendLine("       BrindeConcedido.Qt_Produto,")
        sql.AppendLine("       BrindeConcedido.Cd_TipoNF,")
        sql.AppendLine("       BrindeConcedido.No_Nota")
        sql.AppendLine("FROM   BrindeConcedido")
        If CdBrindeConcedido <> 0 Then
            If flgCondicao = False Then
                sql.AppendLine("WHERE    ")
                flgCondicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("BrindeConcedido.Cd_BrindeConcedido=@CdBrindeConcedido")
        End If

        If CdPessoaUsuaria <> 0 Then
            If flgCondicao = False Then
                sql.AppendLine("WHERE    ")
                flgCondicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("BrindeConcedido.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString

    End Function
    ''' <summary>
    ''' Gera instruções SQL de SELECT da NoCheckSum da tabela BrindeConcedido
    ''' </summary>
    ''' <returns>String com instruções SQL de SELECT da NoCheckSum da tabela BrindeConcedido</returns>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdBrindeConcedido As Integer, ByRef CdPessoaUsuaria As Integer) As String
        ' Returns only the checksum, built over the same FROM and joins as the full selects so the
        ' numbers are comparable; filtering by both keys narrows it to one row, while zero
        ' arguments leave the filter out and give one checksum per row.
        Dim sql As New System.Text.StringBuilder
        Dim flgCondicao As Boolean
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   BrindeConcedido")
        sql.AppendLine("       INNER JOIN Brinde On Brinde.Cd_PessoaUsuaria = BrindeConcedido.Cd_PessoaUsuaria")
        sql.AppendLine("                           And Brinde.Cd_Brinde = BrindeConcedido.Cd_Brinde")
        sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = BrindeConcedido.Cd_PessoaUsuaria ")
        sql.AppendLine("       And Produto.Cd_Produto = BrindeConcedido.Cd_Produto")
        sql.AppendLine("       LEFT JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = BrindeConcedido.Cd_PessoaUsuaria")
        sql.AppendLine("                           And NotaSaida.Cd_TipoNF = BrindeConcedido.Cd_TipoNF")
        sql.AppendLine("                           And NotaSaida.No_Nota = BrindeConcedido.No_Nota")

        If CdBrindeConcedido <> 0 Then
            If flgCondicao = False Then
                sql.AppendLine("WHERE    ")
                flgCondicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("BrindeConcedido.Cd_BrindeConcedido=@CdBrindeConcedido")
        End If

        If CdPessoaUsuaria <> 0 Then
            If flgCondicao = False Then
                sql.AppendLine("WHERE    ")
                flgCondicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("BrindeConcedido.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString

    End Function
    ''' <summary>
    ''' Gera instruções SQL de INSERT na tabela BrindeConcedido
    ''' </summary>
    ''' <returns>String com instruções SQL de INSERT na tabela BrindeConcedido</returns>
    Friend Shared Function _consultarSQLInsert() As String
        ' Cd_BrindeConcedido is supplied by the caller, not generated by this statement, and each
        ' placeholder name matches its column name with an @ prefix.
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("INSERT INTO BrindeConcedido")
        sql.AppendLine("           (Cd_Brinde")
        sql.AppendLine("           ,Cd_BrindeConcedido")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Produto")
        sql.AppendLine("           ,Cd_Promocao")
        sql.AppendLine("           ,Dt_Emissao")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_CupomFiscal")
        sql.AppendLine("           ,No_Impressora")
        sql.AppendLine("           ,Qt_Brinde")
        sql.AppendLine("           ,Qt_Produto")
        sql.AppendLine("           ,Cd_TipoNF")
        sql.AppendLine("           ,No_Nota)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_Brinde")
        sql.AppendLine("           ,@Cd_BrindeConcedido")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_Produto")
        sql.AppendLine("           ,@Cd_Promocao")
        sql.AppendLine("           ,@Dt_Emissao")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_CupomFiscal")
        sql.AppendLine("           ,@No_Impressora")
        sql.AppendLine("           ,@Qt_Brinde")
        sql.AppendLine("           ,@Qt_Produto")
        sql.AppendLine("           ,@Cd_TipoNF")
        sql.AppendLine("           ,@No_Nota)")
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Gera instruções SQL de UPDATE na tabela BrindeConcedido
    ''' </summary>
    ''' <returns>String com instruções SQL de UPDATE na tabela BrindeConcedido</returns>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Rewrites every listed column except the two keys, which identify the row in the WHERE,
        ' so this statement cannot change Cd_BrindeConcedido or Cd_PessoaUsuaria. If no row
        ' matches both keys, nothing is updated.
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("Update BrindeConcedido")
        sql.AppendLine("Set    Cd_Brinde = @Cd_Brinde")
        sql.AppendLine("      ,Cd_Produto = @Cd_Produto")
        sql.AppendLine("      ,Cd_Promocao = @Cd_Promocao")
        sql.AppendLine("      ,Dt_Emissao = @Dt_Emissao")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,No_CupomFiscal = @No_CupomFiscal")
        sql.AppendLine("      ,No_Impressora = @No_Impressora")
        sql.AppendLine("      ,Qt_Brinde = @Qt_Brinde")
        sql.AppendLine("      ,Qt_Produto = @Qt_Produto")
        sql.AppendLine("      ,Cd_TipoNF = @Cd_TipoNF")
        sql.AppendLine("      ,No_Nota = @No_Nota")
        sql.AppendLine("WHERE  Cd_BrindeConcedido = @Cd_BrindeConcedido")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Gera instruções SQL de DELETE na tabela BrindeConcedido
    ''' </summary>
    ''' <returns>String com instruções SQL de DELETE na tabela BrindeConcedido</returns>
    Friend Shared Function _consultarSQLDelete() As String
        ' Removes only the row matching both keys; since both placeholders are always present, the
        ' caller must supply both parameters.
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   BrindeConcedido")
        sql.AppendLine("WHERE  Cd_BrindeConcedido = @Cd_BrindeConcedido")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Retorna uma string com a instrução SqlUpDateCheckSumDeRegistroPAFSQL da classe BrindeConcedido
    ''' </summary>
    ''' <returns>String com a instrução SqlUpDateCheckSumDeRegistroPAFSQL da classe BrindeConcedido</returns>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        ' Writes to No_CheckSumPAF a BINARY_CHECKSUM built from a fixed literal and the listed
        ' columns for the row picked by both keys. _selectValidarCheckSumDeRegistroPAFSQL
        ' recomputes it from the same literal and column list, so any change to one list must be
        ' made in both.
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("Update BrindeConcedido")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_Brinde")
        sql.AppendLine("      ,Cd_Produto")
        sql.AppendLine("      ,Dt_Emissao")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,No_CupomFiscal")
        sql.AppendLine("      ,No_Impressora")
        sql.AppendLine("      ,Qt_Brinde")
        sql.AppendLine("      ,Qt_Produto")
        sql.AppendLine("WHERE  Cd_BrindeConcedido = @Cd_BrindeConcedido")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Retorna uma string com a instrução SqlUpDateCheckSumDeTabelaPAFSQL da classe BrindeConcedido
    ''' </summary>
    ''' <returns>String com a instrução SqlUpDateCheckSumDeTabelaPAFSQL da classe BrindeConcedido</returns>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        ' The table-level value stored here is a row count, not a hash: it writes COUNT(*) of
        ' BrindeConcedido into the CheckSumTabela row named 'BrindeConcedido'. If that row does
        ' not exist, the update changes nothing.
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM BrindeConcedido)")
        sql.AppendLine("WHERE  Nm_Tabela = 'BrindeConcedido'")
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Retorna uma string com a instrução SqlValidarCheckSumDeTabelaPAFSQL da classe BrindeConcedido
    ''' </summary>
    ''' <returns>String com a instrução SqlValidarCheckSumDeTabelaPAFSQL da classe BrindeConcedido</returns>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        ' Returns the current row count minus the count stored by
        ' _selectUpDateCheckSumDeTabelaPAFSQL: 0 when they agree, and 2 when there are 12 rows but
        ' 10 were stored. A missing CheckSumTabela row makes the subquery null, and the difference
        ' is then null.
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'BrindeConcedido') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   BrindeConcedido")
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Retorna uma string com a instrução SqlValidarCheckSumDeRegistroPAFSQL da classe BrindeConcedido
    ''' </summary>
    ''' <returns>String com a instrução SqlValidarCheckSumDeRegistroPAFSQL da classe BrindeConcedido</returns>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        ' Returns the stored No_ChecksumPAF minus a checksum recomputed from the same literal and
        ' columns as _selectUpDateCheckSumDeRegistroPAFSQL, for the row picked by both keys; 0
        ' means the stored and recomputed values agree.
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_Brinde")
        sql.AppendLine("      ,Cd_Produto")
        sql.AppendLine("      ,Dt_Emissao")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,No_CupomFiscal")
        sql.AppendLine("      ,No_Impressora")
        sql.AppendLine("      ,Qt_Brinde")
        sql.AppendLine("      ,Qt_Produto")
        sql.AppendLine("WHERE  Cd_BrindeConcedido = @Cd_BrindeConcedido")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return sql.ToString
    End Function
End Class
