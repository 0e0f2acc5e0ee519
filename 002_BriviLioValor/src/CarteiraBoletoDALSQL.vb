Friend Class CarteiraBoletoDALSQL


#Region "SQL"

#Region "SQL para Consultar"

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New System.Text.StringBuilder

        ' IsNull turns a NULL counter into 0, so a matching row with no counter yet reads as 0 and
        ' not as DBNull.
        sql.AppendLine("Select IsNull(CarteiraBoleto.No_ProximoNossoNumero,0) As No_ProximoNossoNumero")
        sql.AppendLine("FROM   CarteiraBoleto")
        sql.AppendLine("WHERE  Cd_CarteiraBoleto = @CdCarteiraBoleto")
        ' The flag is required here too, so this variant and the one below both return nothing for
        ' carteiras that have the flag off.
        sql.AppendLine("       AND Ic_UtilizarNoBdEmNossoNumero = 1")
        sql.AppendLine("")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Same row selection as _consultarSQLSelectIdentificador, but the result is the counter with
    ''' Parametro.No_BD appended as decimal digits.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificadorComNumeroBandoDeDados() As String
        Dim sql As New System.Text.StringBuilder

        ' The two numbers are joined as text and then read back as an integer: a counter of 123
        ' with No_BD 4 gives "123" + "4" = "1234", returned as 1234. Each extra digit of No_BD
        ' multiplies the counter's share by ten, and the result must still fit in a SQL integer. A
        ' NULL in either column makes the concatenation NULL, and unlike the method above there is
        ' no IsNull here.
        sql.AppendLine("Select Convert(integer, Convert(Varchar,CarteiraBoleto.No_ProximoNossoNumero) + Convert(Varchar,Parametro.No_BD)) As No_ProximoNossoNumero")
        ' The comma join is a cross join: every Parametro row is paired with the matching
        ' carteira, so the query returns one row per Parametro row.
        sql.AppendLine("FROM   CarteiraBoleto, Parametro")
        sql.AppendLine("WHERE  Cd_CarteiraBoleto = @CdCarteiraBoleto")
        sql.AppendLine("       AND Ic_UtilizarNoBdEmNossoNumero = 1")
        sql.AppendLine("")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Builds the list query with the joined ConBan columns and a checksum. Each numeric argument
    ''' left at 0 and each string argument that is blank after Trim adds no condition, so calling it
    ''' with no arguments returns every carteira that has a matching ConBan row. IcAtiva uses -1 as
    ''' its "not given" value because 0 is a real value to filter on (inactive). The caller must
    ''' bind a parameter for each condition that was emitted, and only those.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdAgencia As Integer = 0, Optional ByVal CdBanco As Integer = 0, Optional ByVal CdCarteiraBoleto As Integer = 0, Optional ByVal CdConta As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsNumeroConvenio As String = "", Optional ByVal IcAtiva As Integer = -1, Optional ByVal NmCarteiraBoleto As String = "", Optional ByVal NoProximoNossoNumero As Integer = 0, Optional ByVal NoTipoArquivoRemessaERetorno As Integer = 0) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       CarteiraBoleto.Cd_Agencia,")
        sql.AppendLine("       CarteiraBoleto.Cd_Banco,")
        sql.AppendLine("       CarteiraBoleto.Cd_CarteiraBoleto,")
        sql.AppendLine("       CarteiraBoleto.Cd_Conta,")
        sql.AppendLine("       CarteiraBoleto.Cd_PessoaUsuaria,")
        sql.AppendLine("       CarteiraBoleto.Ds_NumeroConvenio,")
        sql.AppendLine("       CarteiraBoleto.Ds_PrimeiraInstrucaoBoleto,")
        sql.AppendLine("       CarteiraBoleto.Ds_SegundaInstrucaoBoleto,")
        sql.AppendLine("       CarteiraBoleto.Ic_Ativa,")
        sql.AppendLine("       CarteiraBoleto.Ic_Sincronizado,")
        sql.AppendLine("       CarteiraBoleto.Ic_UtilizarNoBdEmNossoNumero,")
        sql.AppendLine("       CarteiraBoleto.Nm_CarteiraBoleto,")
        sql.AppendLine("       CarteiraBoleto.No_BDFezAtualizacao,")
        sql.AppendLine("       CarteiraBoleto.No_MaximoNossoNumero,")
        sql.AppendLine("       CarteiraBoleto.No_ProximoNossoNumero,")
        sql.AppendLine("       CarteiraBoleto.No_TipoArquivoRemessaERetorno,")
        sql.AppendLine("       CarteiraBoleto.Ds_LocalPagamento,")
        sql.AppendLine("       CarteiraBoleto.Ic_GerarMensagemVariavelRemessa,")
        sql.AppendLine("       CarteiraBoleto.Tx_DeJurosAposVencimento,")
        sql.AppendLine("       CarteiraBoleto.Tx_DeMultaAposVencimento,")
        sql.AppendLine("       ConBan.Dv_Agencia,")
        sql.AppendLine("       ConBan.Dv_Conta,")
        sql.AppendLine("       ConBan.Nm_Correntista,")
        ' BINARY_CHECKSUM(*) is taken over all columns of the joined CarteiraBoleto and ConBan
        ' row. _obterSQLSelect and _obterNoCheckSumSQLSelect compute it over the same FROM and
        ' join, so their values for the same keys can be compared.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   CarteiraBoleto")
        ' Being an INNER JOIN, a carteira with no ConBan row for the same person, bank, agency and
        ' account is left out of the result, even when it matches every filter.
        sql.AppendLine("       INNER JOIN ConBan On ConBan.Cd_PessoaUsuaria = CarteiraBoleto.Cd_PessoaUsuaria And ConBan.Cd_Banco = CarteiraBoleto.Cd_Banco And ConBan.Cd_PessoaUsuaria = CarteiraBoleto.Cd_PessoaUsuaria And ConBan.Cd_Agencia = CarteiraBoleto.Cd_Agencia And ConBan.Cd_Conta = CarteiraBoleto.Cd_Conta")

        ' Starts as False; the first condition emitted writes WHERE and sets it, and every later
        ' one is preceded by And. For example, CdBanco=1 and CdConta=5 produce "WHERE",
        ' "CarteiraBoleto.Cd_Banco=@CdBanco", "And", "CarteiraBoleto.Cd_Conta=@CdConta", each on
        ' its own line, which SQL reads as ordinary whitespace.
        Dim PrimeiraCondicao As Boolean
        If CdAgencia <> 0 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.Cd_Agencia=@CdAgencia")
        End If
        If CdBanco <> 0 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.Cd_Banco=@CdBanco")
        End If
        If CdCarteiraBoleto <> 0 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.Cd_CarteiraBoleto=@CdCarteiraBoleto")
        End If
        If CdConta <> 0 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.Cd_Conta=@CdConta")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' The Trim test keeps a string of only spaces from adding a condition. A Nothing argument
        ' would fail here, because Trim is called on it directly.
        If DsNumeroConvenio.Trim <> "" Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            ' Only the column is uppercased. Whether the match ignores case, and whether it is
            ' partial, depends on the value the caller binds to @DsNumeroConvenio, including any %
            ' wildcards.
            sql.AppendLine("Upper(CarteiraBoleto.Ds_NumeroConvenio) Like @DsNumeroConvenio")
        End If
        ' A 0 argument adds Ic_Ativa=@IcAtiva and so selects inactive carteiras. Only -1 means no
        ' filter.
        If IcAtiva <> -1 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.Ic_Ativa=@IcAtiva")
        End If
        If NmCarteiraBoleto.Trim <> "" Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            ' Same LIKE rule as the convenio filter: the case and wildcards of the bound
            ' @NmCarteiraBoleto value decide what matches.
            sql.AppendLine("Upper(CarteiraBoleto.Nm_CarteiraBoleto) Like @NmCarteiraBoleto")
        End If
        If NoProximoNossoNumero <> 0 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.No_ProximoNossoNumero=@NoProximoNossoNumero")
        End If
        If NoTipoArquivoRemessaERetorno <> 0 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.No_TipoArquivoRemessaERetorno=@NoTipoArquivoRemessaERetorno")
        End If

        ' With no filter given, the text ends after the join line and has no WHERE clause.
        Return sql.ToString

    End Function

#End Region

#Region "SQL Para o Método Obter"

    ''' <summary>
    ''' Same columns, join and checksum as _consultarSQLSelect, but it filters only on the five key
    ''' columns, each skipped when 0. Passing all five keys narrows the result to at most one
    ''' carteira, though the join could still yield more rows. The ByRef arguments are read only, so
    ''' the caller's variables are not changed.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdAgencia As Integer, ByRef CdBanco As Integer, ByRef CdCarteiraBoleto As Integer, ByRef CdConta As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       CarteiraBoleto.Cd_Agencia,")
        sql.AppendLine("       CarteiraBoleto.Cd_Banco,")
        sql.AppendLine("       CarteiraBoleto.Cd_CarteiraBoleto,")
        sql.AppendLine("       CarteiraBoleto.Cd_Conta,")
        sql.AppendLine("       CarteiraBoleto.Cd_PessoaUsuaria,")
        sql.AppendLine("       CarteiraBoleto.Ds_NumeroConvenio,")
        sql.AppendLine("       CarteiraBoleto.Ds_PrimeiraInstrucaoBoleto,")
        sql.AppendLine("       CarteiraBoleto.Ds_SegundaInstrucaoBoleto,")
        sql.AppendLine("       CarteiraBoleto.Ic_Ativa,")
        sql.AppendLine("       CarteiraBoleto.Ic_Sincronizado,")
        sql.AppendLine("       CarteiraBoleto.Ic_UtilizarNoBdEmNossoNumero,")
        sql.AppendLine("       CarteiraBoleto.Nm_CarteiraBoleto,")
        sql.AppendLine("       CarteiraBoleto.No_BDFezAtualizacao,")
        sql.AppendLine("       CarteiraBoleto.No_MaximoNossoNumero,")
        sql.AppendLine("       CarteiraBoleto.No_ProximoNossoNumero,")
        sql.AppendLine("       CarteiraBoleto.No_TipoArquivoRemessaERetorno,")
        sql.AppendLine("       CarteiraBoleto.Ds_LocalPagamento,")
        sql.AppendLine("       CarteiraBoleto.Ic_GerarMensagemVariavelRemessa,")
        sql.AppendLine("       CarteiraBoleto.Tx_DeJurosAposVencimento,")
        sql.AppendLine("       CarteiraBoleto.Tx_DeMultaAposVencimento,")
        sql.AppendLine("       ConBan.Dv_Agencia,")
        sql.AppendLine("       ConBan.Dv_Conta,")
        sql.AppendLine("       ConBan.Nm_Correntista,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   CarteiraBoleto")
        sql.AppendLine("       INNER JOIN ConBan On ConBan.Cd_PessoaUsuaria = CarteiraBoleto.Cd_PessoaUsuaria And ConBan.Cd_Banco = CarteiraBoleto.Cd_Banco And ConBan.Cd_PessoaUsuaria = CarteiraBoleto.Cd_PessoaUsuaria And ConBan.Cd_Agencia = CarteiraBoleto.Cd_Agencia And ConBan.Cd_Conta = CarteiraBoleto.Cd_Conta")

        ' Same WHERE/And sequencing as in _consultarSQLSelect. If all five keys are 0 there is no
        ' WHERE clause, and every joined carteira is returned.
        Dim PrimeiraCondicao As Boolean
        If CdAgencia <> 0 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.Cd_Agencia=@CdAgencia")
        End If
        If CdBanco <> 0 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.Cd_Banco=@CdBanco")
        End If
        If CdCarteiraBoleto <> 0 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.Cd_CarteiraBoleto=@CdCarteiraBoleto")
        End If
        If CdConta <> 0 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.Cd_Conta=@CdConta")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' The parameter names follow the no-underscore style (@CdAgencia, @CdBanco and so on),
        ' matching _consultarSQLSelect and not the insert, update and delete texts.
        Return sql.ToString

    End Function

    ''' <summary>
    ''' Key lookup like _obterSQLSelect, but it reads CarteiraBoleto alone, with no ConBan join and
    ''' no checksum. A carteira therefore counts as found here even when it has no ConBan row, which
    ''' the join in _obterSQLSelect would hide.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdAgencia As Integer, ByRef CdBanco As Integer, ByRef CdCarteiraBoleto As Integer, ByRef CdConta As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       CarteiraBoleto.Cd_Agencia,")
        sql.AppendLine("       CarteiraBoleto.Cd_Banco,")
        sql.AppendLine("       CarteiraBoleto.Cd_CarteiraBoleto,")
        sql.AppendLine("       CarteiraBoleto.Cd_Conta,")
        sql.AppendLine("       CarteiraBoleto.Cd_PessoaUsuaria,")
        sql.AppendLine("       CarteiraBoleto.Ds_NumeroConvenio,")
        sql.AppendLine("       CarteiraBoleto.Ds_PrimeiraInstrucaoBoleto,")
        sql.AppendLine("       CarteiraBoleto.Ds_SegundaInstrucaoBoleto,")
        sql.AppendLine("       CarteiraBoleto.Ic_Ativa,")
        sql.AppendLine("       CarteiraBoleto.Ic_Sincronizado,")
        sql.AppendLine("       CarteiraBoleto.Ic_UtilizarNoBdEmNossoNumero,")
        sql.AppendLine("       CarteiraBoleto.Nm_CarteiraBoleto,")
        sql.AppendLine("       CarteiraBoleto.No_BDFezAtualizacao,")
        sql.AppendLine("       CarteiraBoleto.No_MaximoNossoNumero,")
        sql.AppendLine("       CarteiraBoleto.No_ProximoNossoNumero,")
        sql.AppendLine("       CarteiraBoleto.No_TipoArquivoRemessaERetorno,")
        sql.AppendLine("       CarteiraBoleto.Ds_LocalPagamento,")
        sql.AppendLine("       CarteiraBoleto.Ic_GerarMensagemVariavelRemessa,")
        sql.AppendLine("       CarteiraBoleto.Tx_DeJurosAposVencimento,")
        sql.AppendLine("       CarteiraBoleto.Tx_DeMultaAposVencimento")
        ' The WHERE clause below refers only to CarteiraBoleto columns, so the query needs no join
        ' to bind its conditions.
        sql.AppendLine("FROM   CarteiraBoleto")

        Dim PrimeiraCondicao As Boolean
        If CdAgencia <> 0 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.Cd_Agencia=@CdAgencia")
        End If
        If CdBanco <> 0 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.Cd_Banco=@CdBanco")
        End If
        If CdCarteiraBoleto <> 0 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.Cd_CarteiraBoleto=@CdCarteiraBoleto")
        End If
        If CdConta <> 0 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.Cd_Conta=@CdConta")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns only the checksum for the rows matching the given keys. It uses the same FROM, join
    ''' and key conditions as _obterSQLSelect, so for unchanged data both return the same
    ''' No_CheckSum value for the same keys.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAgencia As Integer, ByRef CdBanco As Integer, ByRef CdCarteiraBoleto As Integer, ByRef CdConta As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        ' The checksum is the only column selected, but with * it is still computed over every
        ' column of the joined row, not over this one output column.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   CarteiraBoleto")
        sql.AppendLine("       INNER JOIN ConBan On ConBan.Cd_PessoaUsuaria = CarteiraBoleto.Cd_PessoaUsuaria And ConBan.Cd_Banco = CarteiraBoleto.Cd_Banco And ConBan.Cd_PessoaUsuaria = CarteiraBoleto.Cd_PessoaUsuaria And ConBan.Cd_Agencia = CarteiraBoleto.Cd_Agencia And ConBan.Cd_Conta = CarteiraBoleto.Cd_Conta")

        Dim PrimeiraCondicao As Boolean
        If CdAgencia <> 0 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.Cd_Agencia=@CdAgencia")
        End If
        If CdBanco <> 0 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.Cd_Banco=@CdBanco")
        End If
        If CdCarteiraBoleto <> 0 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.Cd_CarteiraBoleto=@CdCarteiraBoleto")
        End If
        If CdConta <> 0 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.Cd_Conta=@CdConta")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not PrimeiraCondicao Then
                sql.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CarteiraBoleto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString

    End Function

#End Region

#Region "SQL Para Inserir"
    ''' <summary>
    ''' Inserts a complete row, with a parameter for each of the 20 listed columns, including all
    ''' five key columns; Cd_CarteiraBoleto is therefore a value the caller binds. The columns and
    ''' VALUES entries appear in the same order and must stay aligned when either list is edited.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New System.Text.StringBuilder

        ' The ConBan columns, the checksum and the other columns returned by the select queries
        ' are not written here, because this statement touches only CarteiraBoleto.
        sql.AppendLine("INSERT INTO CarteiraBoleto")
        sql.AppendLine("           (Cd_Agencia")
        sql.AppendLine("           ,Cd_Banco")
        sql.AppendLine("           ,Cd_CarteiraBoleto")
        sql.AppendLine("           ,Cd_Conta")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Ds_NumeroConvenio")
        sql.AppendLine("           ,Ds_PrimeiraInstrucaoBoleto")
        sql.AppendLine("           ,Ds_SegundaInstrucaoBoleto")
        sql.AppendLine("           ,Ic_Ativa")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Ic_UtilizarNoBdEmNossoNumero")
        sql.AppendLine("           ,Nm_CarteiraBoleto")
        sql.AppendLine("           ,No_BDFezAtualizacao")
        sql.AppendLine("           ,No_MaximoNossoNumero")
        sql.AppendLine("           ,No_ProximoNossoNumero")
        sql.AppendLine("           ,No_TipoArquivoRemessaERetorno")
        sql.AppendLine("           ,Ds_LocalPagamento")
        sql.AppendLine("           ,Ic_GerarMensagemVariavelRemessa")
        sql.AppendLine("           ,Tx_DeJurosAposVencimento")
        sql.AppendLine("           ,Tx_DeMultaAposVencimento)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_Agencia")
        sql.AppendLine("           ,@Cd_Banco")
        sql.AppendLine("           ,@Cd_CarteiraBoleto")
        sql.AppendLine("           ,@Cd_Conta")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Ds_NumeroConvenio")
        sql.AppendLine("           ,@Ds_PrimeiraInstrucaoBoleto")
        sql.AppendLine("           ,@Ds_SegundaInstrucaoBoleto")
        sql.AppendLine("           ,@Ic_Ativa")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Ic_UtilizarNoBdEmNossoNumero")
        sql.AppendLine("           ,@Nm_CarteiraBoleto")
        sql.AppendLine("           ,@No_BDFezAtualizacao")
        sql.AppendLine("           ,@No_MaximoNossoNumero")
        sql.AppendLine("           ,@No_ProximoNossoNumero")
        sql.AppendLine("           ,@No_TipoArquivoRemessaERetorno")
        sql.AppendLine("           ,@Ds_LocalPagamento")
        sql.AppendLine("           ,@Ic_GerarMensagemVariavelRemessa")
        sql.AppendLine("           ,@Tx_DeJurosAposVencimento")
        sql.AppendLine("           ,@Tx_DeMultaAposVencimento)")

        Return sql.ToString
    End Function
#End Region

#Region "SQL Para Atualizar"
    ''' <summary>
    ''' Overwrites all 15 non-key columns of the row identified by the five keys; the key columns
    ''' themselves are never changed. A parameter left unbound makes the command fail, not keep the
    ''' old value, so callers must bind every SET parameter.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Update  CarteiraBoleto")
        sql.AppendLine("SET     Ds_NumeroConvenio = @Ds_NumeroConvenio")
        sql.AppendLine("       ,Ds_PrimeiraInstrucaoBoleto = @Ds_PrimeiraInstrucaoBoleto")
        sql.AppendLine("       ,Ds_SegundaInstrucaoBoleto = @Ds_SegundaInstrucaoBoleto")
        sql.AppendLine("       ,Ds_LocalPagamento = @Ds_LocalPagamento")
        sql.AppendLine("       ,Ic_Ativa = @Ic_Ativa")
        sql.AppendLine("       ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("       ,Ic_UtilizarNoBdEmNossoNumero = @Ic_UtilizarNoBdEmNossoNumero")
        sql.AppendLine("       ,Nm_CarteiraBoleto = @Nm_CarteiraBoleto")
        sql.AppendLine("       ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
        sql.AppendLine("       ,No_MaximoNossoNumero = @No_MaximoNossoNumero")
        sql.AppendLine("       ,No_ProximoNossoNumero = @No_ProximoNossoNumero")
        sql.AppendLine("       ,No_TipoArquivoRemessaERetorno = @No_TipoArquivoRemessaERetorno")
        sql.AppendLine("       ,Ic_GerarMensagemVariavelRemessa = @Ic_GerarMensagemVariavelRemessa")
        sql.AppendLine("       ,Tx_DeJurosAposVencimento = @Tx_DeJurosAposVencimento")
        sql.AppendLine("       ,Tx_DeMultaAposVencimento = @Tx_DeMultaAposVencimento")
        ' All five keys are required, and no 0-means-any rule applies here. If no row matches, the
        ' statement simply changes nothing.
        sql.AppendLine("WHERE  Cd_Agencia = @Cd_Agencia")
        sql.AppendLine("       And Cd_Banco = @Cd_Banco")
        sql.AppendLine("       And Cd_CarteiraBoleto = @Cd_CarteiraBoleto")
        sql.AppendLine("       And Cd_Conta = @Cd_Conta")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString
    End Function
#End Region

#Region "SQL Para Deletar"
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   CarteiraBoleto")
        sql.AppendLine("WHERE  Cd_Agencia = @Cd_Agencia")
        sql.AppendLine("       And Cd_Banco = @Cd_Banco")
        sql.AppendLine("       And Cd_CarteiraBoleto = @Cd_CarteiraBoleto")
        sql.AppendLine("       And Cd_Conta = @Cd_Conta")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString
    End Function
#End Region

#End Region
End Class
