' Builds SQL Server command text for the ContaAPagarDeNotaEntrada table, which links an entry note
' (supplier, user, note type and note number) to a ContaAPagar payable. Each Shared function only
' returns a statement string and binds no parameters, so the caller must add every @name the text
' uses before running it. The select builders share one pattern: a local Comparador flag turns
' each nonzero argument into a WHERE or And predicate. Insert, update and delete identify a row by
' five columns, and the PAF functions keep per-row and per-table check values that the matching
' validation queries compare against.
Imports System.Text

''' <summary>
''' Holds no fields and every member is Friend Shared, so no state carries between calls; each
''' function starts a new StringBuilder and returns independent text.
''' </summary>
Friend Class ContaAPagarDeNotaEntradaDALSQL
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New System.Text.StringBuilder
        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdFornecedor As Integer = 0,
                                               Optional ByVal CdPessoaUsuaria As Integer = 0,
                                               Optional ByVal CdTipoNF As Byte = 0,
                                               Optional ByVal NoContasAPagar As Integer = 0,
                                               Optional ByVal NoNota As Integer = 0,
                                               Optional ByVal IdDocumentoFornecedor As String = "") As String

        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ContaAPagarDeNotaEntrada.Cd_Fornecedor,")
        sql.AppendLine("       ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria,")
        sql.AppendLine("       ContaAPagarDeNotaEntrada.Cd_TipoNF,")
        sql.AppendLine("       ContaAPagarDeNotaEntrada.Ic_Sincronizado,")
        sql.AppendLine("       ContaAPagarDeNotaEntrada.No_ContasAPagar,")
        sql.AppendLine("       ContaAPagarDeNotaEntrada.No_Nota,")
        sql.AppendLine("       ContaAPagar.Cd_BancoContaAPagar,")
        sql.AppendLine("       ContaAPagar.Cd_Pessoa,")
        sql.AppendLine("       ContaAPagar.Cd_FPag,")
        sql.AppendLine("       ContaAPagar.Cd_TipoContaAPagar,")
        sql.AppendLine("       ContaAPagar.Dt_Lancamento,")
        sql.AppendLine("       ContaAPagar.Dt_Vencimento,")
        sql.AppendLine("       ContaAPagar.Ic_LancamentoFeitoPeloSistema,")
        sql.AppendLine("       ContaAPagar.Ic_Sincronizado,")
        sql.AppendLine("       ContaAPagar.Id_DocumentoFornecedor,")
        sql.AppendLine("       ContaAPagar.No_CodigoBarras,")
        sql.AppendLine("       ContaAPagar.No_ContasAPagar,")
        sql.AppendLine("       ContaAPagar.No_SeqDespesa,")
        sql.AppendLine("       ContaAPagar.No_Situacao,")
        sql.AppendLine("       ContaAPagar.Qt_DiasProtesto,")
        sql.AppendLine("       ContaAPagar.Vl_Acrescimo,")
        sql.AppendLine("       ContaAPagar.Vl_Debito,")
        sql.AppendLine("       ContaAPagar.Vl_Descontos,")
        sql.AppendLine("       ContaAPagar.Vl_MoraDiaria,")
        sql.AppendLine("       ContaAPagar.Vl_MoraMulta,")
        sql.AppendLine("       ContaAPagar.Vl_Pagamentos,")
        sql.AppendLine("       ContaAPagar.Vl_SaldoDebito,")
        sql.AppendLine("       Pessoa.Nm_Pessoa As Nm_Fornecedor,")
        sql.AppendLine("       TipoContaAPagar.Ds_ContaAPagar,")
        ' The CASE has no ELSE, so a No_Situacao other than 1, 2 or 3 yields NULL in DsSituacao.
        sql.AppendLine("       Case ContaAPagar.No_Situacao When 1 Then 'PENDENTE' When 2 Then 'PAGO PARCIALMENTE' When 3 Then 'LIQUIDADO' End As DsSituacao,")
        ' Same as above: any Cd_FPag other than 1 or 2 gives a NULL Ds_FPag.
        sql.AppendLine("       Case Cd_FPag When 1 then 'CARTEIRA' When 2 Then 'BANCARIA' End As Ds_FPag,")
        ' BINARY_CHECKSUM(*) covers every column of all tables in the FROM clause, not just the
        ' list above. _obterNoCheckSumSQLSelect computes the same value only while both keep
        ' identical joins.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ContaAPagarDeNotaEntrada")
        ' The payable is matched on both Cd_PessoaUsuaria and No_ContasAPagar. Because every join
        ' is INNER, a link row whose payable, person or payable type is missing does not appear in
        ' the result.
        sql.AppendLine("       INNER JOIN ContaAPagar On ContaAPagar.Cd_PessoaUsuaria = ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ContaAPagar.No_ContasAPagar  = ContaAPagarDeNotaEntrada.No_ContasAPagar")
        sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ContaAPagar.Cd_Pessoa")
        sql.AppendLine("       INNER JOIN TipoContaAPagar On TipoContaAPagar.Cd_TipoContaAPagar = ContaAPagar.Cd_TipoContaAPagar")

        ' Comparador starts False by Visual Basic default, so the first active filter writes WHERE
        ' and each later one writes And on its own line before its predicate.
        Dim Comparador As Boolean
        ' Filters are checked in a fixed order (supplier, user, note type, payable number, note
        ' number, document id), which sets the order of predicates in the text but not the rows
        ' returned.
        If CdFornecedor <> 0 Then
            If Not Comparador Then
                sql.AppendLine("WHERE    ")
                Comparador = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaAPagarDeNotaEntrada.Cd_Fornecedor=@CdFornecedor")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not Comparador Then
                sql.AppendLine("WHERE    ")
                Comparador = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoNF <> 0 Then
            If Not Comparador Then
                sql.AppendLine("WHERE    ")
                Comparador = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaAPagarDeNotaEntrada.Cd_TipoNF=@CdTipoNF")
        End If
        If NoContasAPagar <> 0 Then
            If Not Comparador Then
                sql.AppendLine("WHERE    ")
                Comparador = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaAPagarDeNotaEntrada.No_ContasAPagar=@NoContasAPagar")
        End If
        If NoNota <> 0 Then
            If Not Comparador Then
                sql.AppendLine("WHERE    ")
                Comparador = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaAPagarDeNotaEntrada.No_Nota=@NoNota")
        End If
        ' This is the only filter on the ContaAPagar table rather than the link table. It is
        ' skipped when the argument keeps its default.
        If IdDocumentoFornecedor <> String.Empty Then
            If Not Comparador Then
                sql.AppendLine("WHERE    ")
                Comparador = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaAPagar.Id_DocumentoFornecedor=@IdDocumentoFornecedor")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Gives the same columns, joins and filter logic as _consultarSQLSelect but has no document id
    ''' filter. The ByRef arguments are only read and never assigned, so the caller's variables come
    ''' back unchanged.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoContasAPagar As Integer, ByRef NoNota As Integer) As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ContaAPagarDeNotaEntrada.Cd_Fornecedor,")
        sql.AppendLine("       ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria,")
        sql.AppendLine("       ContaAPagarDeNotaEntrada.Cd_TipoNF,")
        sql.AppendLine("       ContaAPagarDeNotaEntrada.Ic_Sincronizado,")
        sql.AppendLine("       ContaAPagarDeNotaEntrada.No_ContasAPagar,")
        sql.AppendLine("       ContaAPagarDeNotaEntrada.No_Nota,")
        sql.AppendLine("       ContaAPagar.Cd_BancoContaAPagar,")
        sql.AppendLine("       ContaAPagar.Cd_Pessoa,")
        sql.AppendLine("       ContaAPagar.Cd_FPag,")
        sql.AppendLine("       ContaAPagar.Cd_TipoContaAPagar,")
        sql.AppendLine("       ContaAPagar.Dt_Lancamento,")
        sql.AppendLine("       ContaAPagar.Dt_Vencimento,")
        sql.AppendLine("       ContaAPagar.Ic_LancamentoFeitoPeloSistema,")
        sql.AppendLine("       ContaAPagar.Ic_Sincronizado,")
        sql.AppendLine("       ContaAPagar.Id_DocumentoFornecedor,")
        sql.AppendLine("       ContaAPagar.No_CodigoBarras,")
        sql.AppendLine("       ContaAPagar.No_ContasAPagar,")
        sql.AppendLine("       ContaAPagar.No_SeqDespesa,")
        sql.AppendLine("       ContaAPagar.No_Situacao,")
        sql.AppendLine("       ContaAPagar.Qt_DiasProtesto,")
        sql.AppendLine("       ContaAPagar.Vl_Acrescimo,")
        sql.AppendLine("       ContaAPagar.Vl_Debito,")
        sql.AppendLine("       ContaAPagar.Vl_Descontos,")
        sql.AppendLine("       ContaAPagar.Vl_MoraDiaria,")
        sql.AppendLine("       ContaAPagar.Vl_MoraMulta,")
        sql.AppendLine("       ContaAPagar.Vl_Pagamentos,")
        sql.AppendLine("       ContaAPagar.Vl_SaldoDebito,")
        sql.AppendLine("       Pessoa.Nm_Pessoa As Nm_Fornecedor,")
        sql.AppendLine("       TipoContaAPagar.Ds_ContaAPagar,")
        sql.AppendLine("       Case ContaAPagar.No_Situacao When 1 Then 'PENDENTE' When 2 Then 'PAGO PARCIALMENTE' When 3 Then 'LIQUIDADO' End As DsSituacao,")
        sql.AppendLine("       Case Cd_FPag When 1 then 'CARTEIRA' When 2 Then 'BANCARIA' End As Ds_FPag,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM ContaAPagarDeNotaEntrada")
        sql.AppendLine("       INNER JOIN ContaAPagar On ContaAPagar.Cd_PessoaUsuaria = ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ContaAPagar.No_ContasAPagar  = ContaAPagarDeNotaEntrada.No_ContasAPagar")
        sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ContaAPagar.Cd_Pessoa")
        sql.AppendLine("       INNER JOIN TipoContaAPagar On TipoContaAPagar.Cd_TipoContaAPagar = ContaAPagar.Cd_TipoContaAPagar")

        Dim Comparador As Boolean
        If CdFornecedor <> 0 Then
            If Not Comparador Then
                sql.AppendLine("WHERE    ")
                Comparador = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaAPagarDeNotaEntrada.Cd_Fornecedor=@CdFornecedor")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not Comparador Then
                sql.AppendLine("WHERE    ")
                Comparador = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoNF <> 0 Then
            If Not Comparador Then
                sql.AppendLine("WHERE    ")
                Comparador = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaAPagarDeNotaEntrada.Cd_TipoNF=@CdTipoNF")
        End If
        If NoContasAPagar <> 0 Then
            If Not Comparador Then
                sql.AppendLine("WHERE    ")
                Comparador = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaAPagarDeNotaEntrada.No_ContasAPagar=@NoContasAPagar")
        End If
        If NoNota <> 0 Then
            If Not Comparador Then
                sql.AppendLine("WHERE    ")
                Comparador = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaAPagarDeNotaEntrada.No_Nota=@NoNota")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Reads only the link table, with no joins, so a link row is returned even if its payable no
    ''' longer exists. As in the other builders, zero arguments add no predicate.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoContasAPagar As Integer, ByRef NoNota As Integer) As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria,")
        sql.AppendLine("       ContaAPagarDeNotaEntrada.Cd_Fornecedor,")
        sql.AppendLine("       ContaAPagarDeNotaEntrada.Cd_TipoNF,")
        sql.AppendLine("       ContaAPagarDeNotaEntrada.Ic_Sincronizado,")
        sql.AppendLine("       ContaAPagarDeNotaEntrada.No_ContasAPagar,")
        sql.AppendLine("       ContaAPagarDeNotaEntrada.No_Nota")
        sql.AppendLine("FROM   ContaAPagarDeNotaEntrada")

        Dim Comparador As Boolean
        If CdFornecedor <> 0 Then
            If Not Comparador Then
                sql.AppendLine("WHERE    ")
                Comparador = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaAPagarDeNotaEntrada.Cd_Fornecedor=@CdFornecedor")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not Comparador Then
                sql.AppendLine("WHERE    ")
                Comparador = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoNF <> 0 Then
            If Not Comparador Then
                sql.AppendLine("WHERE    ")
                Comparador = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaAPagarDeNotaEntrada.Cd_TipoNF=@CdTipoNF")
        End If
        If NoContasAPagar <> 0 Then
            If Not Comparador Then
                sql.AppendLine("WHERE    ")
                Comparador = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaAPagarDeNotaEntrada.No_ContasAPagar=@NoContasAPagar")
        End If
        If NoNota <> 0 Then
            If Not Comparador Then
                sql.AppendLine("WHERE    ")
                Comparador = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaAPagarDeNotaEntrada.No_Nota=@NoNota")
        End If

        Return sql.ToString
    End Function

    Friend Shared Function _existeSQLSelect() As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ContaAPagarDeNotaEntrada.No_ContasAPagar")
        sql.AppendLine("FROM   ContaAPagarDeNotaEntrada")
        sql.AppendLine("WHERE  ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        sql.AppendLine("       AND ContaAPagarDeNotaEntrada.Cd_Fornecedor=@CdFornecedor")
        sql.AppendLine("       AND ContaAPagarDeNotaEntrada.Cd_TipoNF=@CdTipoNF")
        sql.AppendLine("       AND ContaAPagarDeNotaEntrada.No_Nota=@NoNota")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the row checksum, using the same joins and zero-skipping filters as the full
    ''' selects. This lets a caller compare a stored No_CheckSum without reading every column again.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoContasAPagar As Integer, ByRef NoNota As Integer) As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ContaAPagarDeNotaEntrada")
        sql.AppendLine("       INNER JOIN ContaAPagar On ContaAPagar.Cd_PessoaUsuaria = ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ContaAPagar.No_ContasAPagar  = ContaAPagarDeNotaEntrada.No_ContasAPagar")
        sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ContaAPagar.Cd_Pessoa")
        sql.AppendLine("       INNER JOIN TipoContaAPagar On TipoContaAPagar.Cd_TipoContaAPagar = ContaAPagar.Cd_TipoContaAPagar")

        Dim Comparador As Boolean
        If CdFornecedor <> 0 Then
            If Not Comparador Then
                sql.AppendLine("WHERE    ")
                Comparador = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaAPagarDeNotaEntrada.Cd_Fornecedor=@CdFornecedor")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not Comparador Then
                sql.AppendLine("WHERE    ")
                Comparador = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoNF <> 0 Then
            If Not Comparador Then
                sql.AppendLine("WHERE    ")
                Comparador = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaAPagarDeNotaEntrada.Cd_TipoNF=@CdTipoNF")
        End If
        If NoContasAPagar <> 0 Then
            If Not Comparador Then
                sql.AppendLine("WHERE    ")
                Comparador = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaAPagarDeNotaEntrada.No_ContasAPagar=@NoContasAPagar")
        End If
        If NoNota <> 0 Then
            If Not Comparador Then
                sql.AppendLine("WHERE    ")
                Comparador = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaAPagarDeNotaEntrada.No_Nota=@NoNota")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Every column is supplied by a parameter with an underscore in its name, and all six must be
    ''' bound. No_CheckSumPAF is not set here, so a new row has no per-row PAF value until
    ''' _selectUpDateCheckSumDeRegistroPAFSQL runs for it.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("INSERT INTO ContaAPagarDeNotaEntrada")
        sql.AppendLine("           (Cd_Fornecedor")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_TipoNF")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_ContasAPagar")
        sql.AppendLine("           ,No_Nota)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_Fornecedor")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_TipoNF")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_ContasAPagar")
        sql.AppendLine("           ,@No_Nota)")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Only Ic_Sincronizado changes. The five key columns appear only in the WHERE, so this text
    ''' cannot move a link to another note or payable; such a change needs a delete and an insert.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("Update ContaAPagarDeNotaEntrada")
        sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("WHERE  Cd_Fornecedor = @Cd_Fornecedor")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        sql.AppendLine("       And No_ContasAPagar = @No_ContasAPagar")
        sql.AppendLine("       And No_Nota = @No_Nota")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Matches on the same five columns as the update. If any parameter does not match an existing
    ''' row, nothing is deleted, and SQL Server raises no error.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ContaAPagarDeNotaEntrada")
        sql.AppendLine("WHERE  Cd_Fornecedor = @Cd_Fornecedor")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        sql.AppendLine("       And No_ContasAPagar = @No_ContasAPagar")
        sql.AppendLine("       And No_Nota = @No_Nota")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Stores a per-row value in No_CheckSumPAF for the row picked by the five key parameters. The
    ''' expression must stay the same as the one in _selectValidarCheckSumDeRegistroPAFSQL, or every
    ''' row will fail validation.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("Update ContaAPagarDeNotaEntrada")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'" &
                       "Ic_Sincronizado")
        sql.AppendLine("WHERE  Cd_Fornecedor = @Cd_Fornecedor")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        sql.AppendLine("       And No_ContasAPagar = @No_ContasAPagar")
        sql.AppendLine("       And No_Nota = @No_Nota")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' The table-level value stored is a row count, not a checksum. With 12 link rows, No_CheckSum
    ''' becomes 12. If CheckSumTabela has no row named ContaAPagarDeNotaEntrada, the update affects
    ''' nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        ' Count(*) is taken at the moment the update runs. It must run again after each insert or
        ' delete through this class for the validation below to return 0.
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ContaAPagarDeNotaEntrada)")
        sql.AppendLine("WHERE  Nm_Tabela = 'ContaAPagarDeNotaEntrada'")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Compares the current row count with the stored count. It returns one row with
    ''' Qt_DiferencaCheckSum, where 0 means they agree.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql As New System.Text.StringBuilder
        ' With 13 rows and a stored 12, the result is 1, meaning a row was added since the last
        ' update. With 11 rows it is -1. If the CheckSumTabela row is missing, the subquery yields
        ' NULL and so does the difference.
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'ContaAPagarDeNotaEntrada') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   ContaAPagarDeNotaEntrada")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Subtracts the recomputed per-row value from the stored No_ChecksumPAF for the row chosen by
    ''' the five key parameters, using the same underscore names as update and delete. A result of 0
    ''' means the row still matches what _selectUpDateCheckSumDeRegistroPAFSQL recorded.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'" &
                       "Ic_Sincronizado")
        sql.AppendLine("WHERE  Cd_Fornecedor = @Cd_Fornecedor")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        sql.AppendLine("       And No_ContasAPagar = @No_ContasAPagar")
        sql.AppendLine("       And No_Nota = @No_Nota")
        Return sql.ToString
    End Function

End Class
