' Builds the SQL text for TipoVenda rows and for the receivable types accepted by them. This
' includes a batch that reads and advances a shared sequence for Cd_TipoVenda, the filtered
' listing, the key fetch, the existence check, the checksum read, and insert, update and delete.
' It also includes the PAF checksum statements that stamp or compare No_CheckSumPAF per row and a
' row count per table in CheckSumTabela. Filters are added only for arguments that differ from
' their sentinels (0 for codes, -1 for indicators), so one function yields several statement
' shapes. Callers bind @CdXxx names for the filtered selects and @Cd_Xxx names for the write and
' checksum statements.
Imports System.Text

Friend Class TipoVendaDALSQL

    ''' <summary>
    ''' Create the SQL command for the Identifier query.
    ''' </summary>    
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim _sql As New StringBuilder
        ' Concatenates the current sequence value and Parametro.No_BD as text and converts the
        ' result to an integer; for example, 57 and 3 give '573', which becomes 573. The FROM
        ' lists two tables without a join condition, so each Parametro row combines with the
        ' matching sequence row. The conversion fails once the concatenated digits exceed the
        ' integer range.
        _sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        _sql.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        _sql.AppendLine("WHERE  Nm_Atributo = 'Cd_TipoVenda'")
        ' The increment runs in the same batch after the read, so the value just returned is the
        ' pre-increment number, and each execution consumes one sequence step for Cd_TipoVenda.
        _sql.AppendLine("UPDATE SequenciadorGeral ")
        _sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        _sql.AppendLine("WHERE  Nm_Atributo = 'Cd_TipoVenda'")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Create the SQL command for the list query.
    ''' </summary>    
    Friend Shared Function _consultarSQLSelect( _
                    Optional ByVal CdPessoaUsuaria As Int32 = 0,
                    Optional ByVal CdTipoVenda As Int32 = 0,
                    Optional ByVal IcAtivo As Integer = -1,
                    Optional ByVal IcExigirCliente As Integer = -1,
                    Optional ByVal IcGerarNfNaVenda As Integer = -1,
                    Optional ByVal NoFormaRecebimento As Int32 = 0) As String

        ' The listing returns every stored column plus a computed checksum. The filters below
        ' follow the order of the parameters.
        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       TipoVenda.Cd_PessoaUsuaria,")
        _sql.AppendLine("       TipoVenda.Cd_TipoVenda,")
        _sql.AppendLine("       TipoVenda.Ds_TipoVenda,")
        _sql.AppendLine("       TipoVenda.Ic_Ativo,")
        _sql.AppendLine("       TipoVenda.Ic_ExigirCliente,")
        _sql.AppendLine("       TipoVenda.Ic_GerarNfNaVenda,")
        _sql.AppendLine("       TipoVenda.Ic_Sincronizado,")
        _sql.AppendLine("       TipoVenda.No_FormaRecebimento,")
        ' BINARY_CHECKSUM(*) covers all columns of the row, so the value lets a caller notice a
        ' later change by comparing it with _obterNoCheckSumSQLSelect.
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   TipoVenda")

        ' The first active filter writes "WHERE" and each later one writes "And". For example,
        ' CdPessoaUsuaria=2, IcAtivo=1 and IcGerarNfNaVenda=0, with the rest left at their
        ' defaults, give WHERE Cd_PessoaUsuaria, And Ic_Ativo, And Ic_GerarNfNaVenda.
        Dim _where As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoVenda.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoVenda <> 0 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoVenda.Cd_TipoVenda=@CdTipoVenda")
        End If

        ' Each indicator is tri-state from the caller's side: -1 skips the condition, and any
        ' other value, including 0, filters on it.
        If IcAtivo <> -1 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoVenda.Ic_Ativo=@IcAtivo")
        End If

        If IcExigirCliente <> -1 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoVenda.Ic_ExigirCliente=@IcExigirCliente")
        End If

        If IcGerarNfNaVenda <> -1 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoVenda.Ic_GerarNfNaVenda=@IcGerarNfNaVenda")
        End If

        ' For NoFormaRecebimento the sentinel is 0, not -1, so rows stored with 0 in that column
        ' cannot be selected by this filter.
        If NoFormaRecebimento <> 0 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoVenda.No_FormaRecebimento=@NoFormaRecebimento")
        End If

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Cria o comando SQL para obter dados utilizando a chave única.
    ''' </summary>    
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoVenda As Int32) As String
        ' Same columns as the listing, filtered only by the two key parts; the ByRef arguments are
        ' only read. A zero part is left out of the filter, and with both parts zero all rows come
        ' back.
        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       TipoVenda.Cd_PessoaUsuaria,")
        _sql.AppendLine("       TipoVenda.Cd_TipoVenda,")
        _sql.AppendLine("       TipoVenda.Ds_TipoVenda,")
        _sql.AppendLine("       TipoVenda.Ic_Ativo,")
        _sql.AppendLine("       TipoVenda.Ic_ExigirCliente,")
        _sql.AppendLine("       TipoVenda.Ic_GerarNfNaVenda,")
        _sql.AppendLine("       TipoVenda.Ic_Sincronizado,")
        _sql.AppendLine("       TipoVenda.No_FormaRecebimento,")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   TipoVenda")

        Dim _where As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoVenda.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoVenda <> 0 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoVenda.Cd_TipoVenda=@CdTipoVenda")
        End If

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Cria o comando SQL para existência ou não dos dados utilizando a chave única.
    ''' </summary>    
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoVenda As Int32) As String
        ' Same stored columns as _obterSQLSelect without the checksum, under the same key filters
        ' and the same zero rule.
        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       TipoVenda.Cd_PessoaUsuaria,")
        _sql.AppendLine("       TipoVenda.Cd_TipoVenda,")
        _sql.AppendLine("       TipoVenda.Ds_TipoVenda,")
        _sql.AppendLine("       TipoVenda.Ic_Ativo,")
        _sql.AppendLine("       TipoVenda.Ic_ExigirCliente,")
        _sql.AppendLine("       TipoVenda.Ic_GerarNfNaVenda,")
        _sql.AppendLine("       TipoVenda.Ic_Sincronizado,")
        _sql.AppendLine("       TipoVenda.No_FormaRecebimento")
        _sql.AppendLine("FROM   TipoVenda")

        Dim _where As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoVenda.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoVenda <> 0 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoVenda.Cd_TipoVenda=@CdTipoVenda")
        End If

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Cria o comando SQL para obter dados utilizando a chave única.
    ''' </summary>    
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoVenda As Int32) As String
        ' Returns only the BINARY_CHECKSUM(*) value for the key filters, to be compared with
        ' No_CheckSum from an earlier fetch of the same row.
        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   TipoVenda")

        Dim _where As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoVenda.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoVenda <> 0 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoVenda.Cd_TipoVenda=@CdTipoVenda")
        End If

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Cria o comando SQL para a inserção de um registro.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        ' Both key parts, including Cd_TipoVenda, are bound like any other value; the statement
        ' does not generate a key itself.
        Dim _sql As New StringBuilder

        _sql.AppendLine("INSERT INTO TipoVenda")
        _sql.AppendLine("           (Cd_PessoaUsuaria")
        _sql.AppendLine("           ,Cd_TipoVenda")
        _sql.AppendLine("           ,Ds_TipoVenda")
        _sql.AppendLine("           ,Ic_Ativo")
        _sql.AppendLine("           ,Ic_ExigirCliente")
        _sql.AppendLine("           ,Ic_GerarNfNaVenda")
        _sql.AppendLine("           ,Ic_Sincronizado")
        _sql.AppendLine("           ,No_FormaRecebimento)")
        _sql.AppendLine("VALUES")
        _sql.AppendLine("           (@Cd_PessoaUsuaria")
        _sql.AppendLine("           ,@Cd_TipoVenda")
        _sql.AppendLine("           ,@Ds_TipoVenda")
        _sql.AppendLine("           ,@Ic_Ativo")
        _sql.AppendLine("           ,@Ic_ExigirCliente")
        _sql.AppendLine("           ,@Ic_GerarNfNaVenda")
        _sql.AppendLine("           ,@Ic_Sincronizado")
        _sql.AppendLine("           ,@No_FormaRecebimento)")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Cria o comando SQL para a alteração de um registro.
    ''' </summary>    
    Friend Shared Function _consultarSQLUpdate() As String
        ' Only non-key columns are set, and the key appears only in WHERE, so a missing key
        ' affects zero rows without an error.
        Dim _sql As New StringBuilder

        _sql.AppendLine("Update TipoVenda")
        _sql.AppendLine("SET    Ds_TipoVenda = @Ds_TipoVenda")
        _sql.AppendLine("      ,Ic_Ativo = @Ic_Ativo")
        _sql.AppendLine("      ,Ic_ExigirCliente = @Ic_ExigirCliente")
        _sql.AppendLine("      ,Ic_GerarNfNaVenda = @Ic_GerarNfNaVenda")
        _sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _sql.AppendLine("      ,No_FormaRecebimento = @No_FormaRecebimento")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And Cd_TipoVenda = @Cd_TipoVenda")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Cria o comando SQL para a exclusão de um registro.
    ''' </summary>    
    Friend Shared Function _consultarSQLDelete() As String
        Dim _sql As New StringBuilder

        ' Both key parameters are always in the condition, with no zero sentinel, so a part bound
        ' as 0 matches only rows stored with 0.
        _sql.AppendLine("DELETE ")
        _sql.AppendLine("FROM   TipoVenda")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And Cd_TipoVenda = @Cd_TipoVenda")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Cria o comando SQL para o PAF
    ''' </summary>    
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        ' Stamps No_CheckSumPAF with a BINARY_CHECKSUM over a fixed string literal and the six
        ' non-key columns of the keyed row. The key columns are not hashed, so only changes to
        ' those six columns alter the value.
        Dim _sql As New StringBuilder

        _sql.AppendLine("Update TipoVenda")
        _sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_TipoVenda")
        _sql.AppendLine("      ,Ic_Ativo")
        _sql.AppendLine("      ,Ic_ExigirCliente")
        _sql.AppendLine("      ,Ic_GerarNfNaVenda")
        _sql.AppendLine("      ,Ic_Sincronizado")
        _sql.AppendLine("      ,No_FormaRecebimento)")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And Cd_TipoVenda = @Cd_TipoVenda")

        Return _sql.ToString
    End Function


    ''' <summary>
    ''' Cria o comando SQL para o PAF
    ''' </summary>    
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim _sql As New StringBuilder

        ' Copies the current TipoVenda row count into the CheckSumTabela row named 'TipoVenda'. If
        ' that row is absent, nothing is updated.
        _sql.AppendLine("UPDATE CheckSumTabela")
        _sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TipoVenda)")
        _sql.AppendLine("WHERE  Nm_Tabela = 'TipoVenda'")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Cria o comando SQL para o PAF
    ''' </summary>    
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim _sql As New StringBuilder

        ' Live row count minus the stored count: 0 when they agree, and a positive number when
        ' rows were added after the last stamp (for example, 10 - 8 = 2). The result is NULL if
        ' CheckSumTabela has no 'TipoVenda' row.
        _sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        _sql.AppendLine("                             FROM   CheckSumTabela")
        _sql.AppendLine("                            WHERE  Nm_Tabela = 'TipoVenda') As Qt_DiferencaCheckSum")
        _sql.AppendLine("FROM   TipoVenda")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Cria o comando SQL para o PAF
    ''' </summary>    
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim _sql As New StringBuilder

        ' IsNull turns a never-stamped No_ChecksumPAF into 0, so such a row yields the negated
        ' fresh checksum instead of NULL. 0 means the hashed columns still match the stamp.
        _sql.AppendLine("SELECT IsNULL(No_ChecksumPAF,0) - BINARY_CHECKSUM('na67ca',Ds_TipoVenda")
        _sql.AppendLine("      ,Ic_Ativo")
        _sql.AppendLine("      ,Ic_ExigirCliente")
        _sql.AppendLine("      ,Ic_GerarNfNaVenda")
        _sql.AppendLine("      ,Ic_Sincronizado")
        _sql.AppendLine("      ,No_FormaRecebimento)")
        _sql.AppendLine("FROM   TipoVenda")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And Cd_TipoVenda = @Cd_TipoVenda")

        Return _sql.ToString
    End Function


    ''' <summary>
    ''' Create the SQL command for the list query.
    ''' </summary>    
    Friend Shared Function _consultarTipoVendaSQLSelect( _
                    Optional ByVal CdPessoaUsuaria As Int32 = 0,
                    Optional ByVal CdTipoVenda As Int32 = 0,
                    Optional ByVal IcAtivo As Integer = -1,
                    Optional ByVal IcExigirCliente As Integer = -1,
                    Optional ByVal IcGerarNfNaVenda As Integer = -1,
                    Optional ByVal NoFormaRecebimento As Int32 = 0) As String

        ' Lists the distinct receivable types linked to the sale types that pass the filters.
        ' DISTINCT collapses a type accepted by several matching sale types into one row.
        Dim _sql As New StringBuilder

        _sql.AppendLine("Select  Distinct")
        _sql.AppendLine("        TipoRecebimento.Cd_TipoRecebimento")
        _sql.AppendLine("       ,TipoRecebimento.Nm_TipoRecebimento")
        _sql.AppendLine("FROM    TipoVenda")
        ' Both joins match on the owner code as well as the type code, so links and receivable
        ' types of a different Cd_PessoaUsuaria are never combined.
        _sql.AppendLine("        INNER JOIN TipoRecebimentoAceitoEmTipoVenda ON TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria = TipoVenda.Cd_PessoaUsuaria")
        _sql.AppendLine("               And TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda = TipoVenda.Cd_TipoVenda")
        _sql.AppendLine("        INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria")
        _sql.AppendLine("                                  AND TipoRecebimento.Cd_TipoRecebimento = TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento")

        Dim _where As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            ' The owner filter is applied to the link table's column, which the inner join forces
            ' to equal TipoVenda.Cd_PessoaUsuaria.
            _sql.AppendLine("TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoVenda <> 0 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoVenda.Cd_TipoVenda=@CdTipoVenda")
        End If

        If IcAtivo <> -1 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoVenda.Ic_Ativo=@IcAtivo")
        End If

        If IcExigirCliente <> -1 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoVenda.Ic_ExigirCliente=@IcExigirCliente")
        End If

        If IcGerarNfNaVenda <> -1 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoVenda.Ic_GerarNfNaVenda=@IcGerarNfNaVenda")
        End If

        If NoFormaRecebimento <> 0 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoVenda.No_FormaRecebimento=@NoFormaRecebimento")
        End If

        ' ORDER BY is appended after any WHERE conditions, so it stays valid whether or not a
        ' filter was written.
        _sql.AppendLine("ORDER BY TipoRecebimento.Nm_TipoRecebimento")

        Return _sql.ToString
    End Function

End Class
