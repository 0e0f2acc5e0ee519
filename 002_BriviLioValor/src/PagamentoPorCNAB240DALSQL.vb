' Builds SQL command texts as strings for the PagamentoPorCNAB240 table and runs nothing itself.
' Each function starts its own StringBuilder and returns the result, so there is no shared state
' and calls can come in any order. The selects all use the same WHERE assembly, where a key only
' decides whether its placeholder appears. The caller binds the actual values afterwards. The
' selects name their placeholders without an underscore (@CdPagamento), while insert and delete
' use underscored names (@Cd_Pagamento), so parameters must be bound under the names of the text
' actually used.
Imports System.Text

''' <summary>
''' Command texts for PagamentoPorCNAB240, which links a payment to one record of a batch inside
''' a CNAB240 file. Its rows are keyed by the five columns Cd_ArquivoCNAB240,
''' Cd_LoteArquivoCNAB240, Cd_Pagamento, Cd_PessoaUsuaria and No_RegistroLoteArquivoCNAB240. The
''' write commands match on all five at once.
''' </summary>
Friend Class PagamentoPorCNAB240DALSQL
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Every argument defaults to Nothing, which for Integer is 0. A call with no arguments
    ''' therefore returns every row of the table with its checksum. The values only choose which
    ''' conditions appear and never enter the text, so the caller binds a parameter for each
    ''' condition present.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(
                                Optional ByVal CdArquivoCNAB240 As Integer = Nothing,
                                Optional ByVal CdLoteArquivoCNAB240 As Integer = Nothing,
                                Optional ByVal CdPagamento As Integer = Nothing,
                                Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                                Optional ByVal NoRegistroLoteArquivoCNAB240 As Integer = Nothing) As String

        ' The column order here is the order a reader sees: the five keys first, then No_CheckSum
        ' as the sixth column.
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       PagamentoPorCNAB240.Cd_ArquivoCNAB240,")
        sql.AppendLine("       PagamentoPorCNAB240.Cd_LoteArquivoCNAB240,")
        sql.AppendLine("       PagamentoPorCNAB240.Cd_Pagamento,")
        sql.AppendLine("       PagamentoPorCNAB240.Cd_PessoaUsuaria,")
        sql.AppendLine("       PagamentoPorCNAB240.No_RegistroLoteArquivoCNAB240,")
        ' BINARY_CHECKSUM(*) covers every column of the table's row, not just the five
        ' selected. It lets a caller detect a change made between reading a row and writing it
        ' back.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' FROM uses the bare table name with no alias, which is why each condition below is
        ' qualified as PagamentoPorCNAB240.column.
        sql.AppendLine("FROM   PagamentoPorCNAB240")

        ' The first condition that is set gets WHERE and every later one gets And. This holds
        ' whatever subset of the five keys is supplied.
        Dim blnPossuiWhere As Boolean
        ' An Integer compared with Nothing is compared with 0. A key that really is 0 cannot
        ' be used as a filter here.
        If CdArquivoCNAB240 <> Nothing Then
            ' blnPossuiWhere starts as False, the Boolean default, so the first condition reached
            ' gets WHERE. For example, with CdArquivoCNAB240=3 and CdPagamento=9, the text gets
            ' WHERE and the Cd_ArquivoCNAB240 condition, then And and the Cd_Pagamento condition.
            ' The two unset keys in between add nothing.
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' A negative key is still not 0, so it adds a filter like any other value.
            sql.AppendLine("PagamentoPorCNAB240.Cd_ArquivoCNAB240=@CdArquivoCNAB240")
        End If
        ' Keys are tested in a fixed order (file, batch, payment, user, record number). That order
        ' alone decides which one receives WHERE.
        If CdLoteArquivoCNAB240 <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCNAB240.Cd_LoteArquivoCNAB240=@CdLoteArquivoCNAB240")
        End If
        If CdPagamento <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' If only CdPagamento is given, this condition is the one that receives WHERE, and
            ' only @CdPagamento needs binding.
            sql.AppendLine("PagamentoPorCNAB240.Cd_Pagamento=@CdPagamento")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCNAB240.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' The keyword and its condition go on separate lines because each AppendLine ends with a
        ' newline, which SQL treats as ordinary whitespace.
        If NoRegistroLoteArquivoCNAB240 <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCNAB240.No_RegistroLoteArquivoCNAB240=@NoRegistroLoteArquivoCNAB240")
        End If

        ' The returned text ends with a newline, so anything appended to it by a caller starts on
        ' a fresh line.
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Builds the same text as _consultarSQLSelect, with all five arguments required. A value
    ''' of 0 still drops its condition. The ByRef arguments are only compared and never
    ''' assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(
                                ByRef CdArquivoCNAB240 As Integer,
                                ByRef CdLoteArquivoCNAB240 As Integer,
                                ByRef CdPagamento As Integer,
                                ByRef CdPessoaUsuaria As Integer,
                                ByRef NoRegistroLoteArquivoCNAB240 As Integer) As String

        ' The select list matches _consultarSQLSelect column for column. A column added to one
        ' builder has to be added to the others for readers of either text to see the same shape.
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       PagamentoPorCNAB240.Cd_ArquivoCNAB240,")
        sql.AppendLine("       PagamentoPorCNAB240.Cd_LoteArquivoCNAB240,")
        sql.AppendLine("       PagamentoPorCNAB240.Cd_Pagamento,")
        sql.AppendLine("       PagamentoPorCNAB240.Cd_PessoaUsuaria,")
        sql.AppendLine("       PagamentoPorCNAB240.No_RegistroLoteArquivoCNAB240,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   PagamentoPorCNAB240")

        Dim blnPossuiWhere As Boolean
        ' The checks are identical to the optional-argument version. Passing all five keys of one
        ' row yields five conditions joined by And, which match at most the rows with that exact
        ' key.
        If CdArquivoCNAB240 <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCNAB240.Cd_ArquivoCNAB240=@CdArquivoCNAB240")
        End If
        If CdLoteArquivoCNAB240 <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCNAB240.Cd_LoteArquivoCNAB240=@CdLoteArquivoCNAB240")
        End If
        If CdPagamento <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCNAB240.Cd_Pagamento=@CdPagamento")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCNAB240.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoRegistroLoteArquivoCNAB240 <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCNAB240.No_RegistroLoteArquivoCNAB240=@NoRegistroLoteArquivoCNAB240")
        End If

        ' A result read with this text carries No_CheckSum, which can later be compared with
        ' _obterNoCheckSumSQLSelect.
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Returns the key columns without a checksum, for checking whether a match exists. With
    ''' all keys at 0, any row in the table counts as a match.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(
                                ByRef CdArquivoCNAB240 As Integer,
                                ByRef CdLoteArquivoCNAB240 As Integer,
                                ByRef CdPagamento As Integer,
                                ByRef CdPessoaUsuaria As Integer,
                                ByRef NoRegistroLoteArquivoCNAB240 As Integer) As String

        ' There is no checksum column here, so rows returned by this text cannot take part in the
        ' change detection the other selects support.
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       PagamentoPorCNAB240.Cd_ArquivoCNAB240,")
        sql.AppendLine("       PagamentoPorCNAB240.Cd_LoteArquivoCNAB240,")
        sql.AppendLine("       PagamentoPorCNAB240.Cd_Pagamento,")
        sql.AppendLine("       PagamentoPorCNAB240.Cd_PessoaUsuaria,")
        ' This is the last column in the list, so it has no trailing comma. Adding a column after
        ' it means adding one here.
        sql.AppendLine("       PagamentoPorCNAB240.No_RegistroLoteArquivoCNAB240")
        sql.AppendLine("FROM   PagamentoPorCNAB240")

        Dim blnPossuiWhere As Boolean
        ' The WHERE assembly is the same as in the other selects, so a key of 0 widens the match
        ' rather than looking for 0.
        If CdArquivoCNAB240 <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCNAB240.Cd_ArquivoCNAB240=@CdArquivoCNAB240")
        End If
        If CdLoteArquivoCNAB240 <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCNAB240.Cd_LoteArquivoCNAB240=@CdLoteArquivoCNAB240")
        End If
        If CdPagamento <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCNAB240.Cd_Pagamento=@CdPagamento")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCNAB240.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoRegistroLoteArquivoCNAB240 <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCNAB240.No_RegistroLoteArquivoCNAB240=@NoRegistroLoteArquivoCNAB240")
        End If

        ' With only some keys set, the text can return several rows. For example, CdPagamento
        ' alone returns every batch record linked to that payment.
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns just the checksum of each matching row. The caller compares it with the
    ''' No_CheckSum returned by the fuller selects to detect a concurrent change. Every key at 0
    ''' returns one value per row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(
                                ByRef CdArquivoCNAB240 As Integer,
                                ByRef CdLoteArquivoCNAB240 As Integer,
                                ByRef CdPagamento As Integer,
                                ByRef CdPessoaUsuaria As Integer,
                                ByRef NoRegistroLoteArquivoCNAB240 As Integer) As String

        ' Only the checksum is selected, but BINARY_CHECKSUM(*) is still computed over the whole
        ' row, the same as in the fuller selects. A value read earlier can therefore be compared
        ' directly with a value read now.
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   PagamentoPorCNAB240")

        Dim blnPossuiWhere As Boolean
        ' To get exactly one checksum back, all five keys have to be nonzero so that every
        ' condition is present.
        If CdArquivoCNAB240 <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCNAB240.Cd_ArquivoCNAB240=@CdArquivoCNAB240")
        End If
        If CdLoteArquivoCNAB240 <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCNAB240.Cd_LoteArquivoCNAB240=@CdLoteArquivoCNAB240")
        End If
        If CdPagamento <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCNAB240.Cd_Pagamento=@CdPagamento")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCNAB240.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoRegistroLoteArquivoCNAB240 <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCNAB240.No_RegistroLoteArquivoCNAB240=@NoRegistroLoteArquivoCNAB240")
        End If

        ' The returned text uses the same undelimited placeholders as the other selects, so the
        ' same parameter names can be bound to both.
        Return sql.ToString
    End Function

    ''' <summary>
    ''' The whole five-column key comes from the caller. A second insert with the same five
    ''' values repeats an existing key.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        ' The insert has no WHERE and no placeholders dropped on 0. All five underscored
        ' parameters must be bound, and 0 is stored as given.
        Dim sql As New StringBuilder
        sql.AppendLine("INSERT INTO PagamentoPorCNAB240")
        sql.AppendLine("           (Cd_ArquivoCNAB240")
        sql.AppendLine("           ,Cd_LoteArquivoCNAB240")
        sql.AppendLine("           ,Cd_Pagamento")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        ' The column list and the VALUES list follow the same order, pairing each column with the
        ' parameter of the same name.
        sql.AppendLine("           ,No_RegistroLoteArquivoCNAB240)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_ArquivoCNAB240")
        sql.AppendLine("           ,@Cd_LoteArquivoCNAB240")
        sql.AppendLine("           ,@Cd_Pagamento")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        ' The statement returns no generated identifier because the caller supplies the whole key.
        sql.AppendLine("           ,@No_RegistroLoteArquivoCNAB240)")
        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Update PagamentoPorCNAB240")
        sql.AppendLine("WHERE  Cd_ArquivoCNAB240 = @Cd_ArquivoCNAB240")
        sql.AppendLine("       And Cd_LoteArquivoCNAB240 = @Cd_LoteArquivoCNAB240")
        sql.AppendLine("       And Cd_Pagamento = @Cd_Pagamento")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_RegistroLoteArquivoCNAB240 = @No_RegistroLoteArquivoCNAB240")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' All five key parameters are always in the text, so a 0 is matched literally rather than
    ''' ignored. Supplying only part of the key removes nothing, not a wider set of rows.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        ' There are five conditions joined by And. A row that shares four of the keys with the
        ' parameters but differs in the fifth is left in place.
        Dim sql As New StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   PagamentoPorCNAB240")
        sql.AppendLine("WHERE  Cd_ArquivoCNAB240 = @Cd_ArquivoCNAB240")
        sql.AppendLine("       And Cd_LoteArquivoCNAB240 = @Cd_LoteArquivoCNAB240")
        sql.AppendLine("       And Cd_Pagamento = @Cd_Pagamento")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_RegistroLoteArquivoCNAB240 = @No_RegistroLoteArquivoCNAB240")
        ' After a delete, the select builders with the same keys return no row for it, and
        ' _obterNoCheckSumSQLSelect returns no checksum.
        Return sql.ToString
    End Function

End Class
