' Builds the SQL text that reads, adds, changes and removes rows of the AjusteEDI table, returning
' strings and running nothing itself. The class keeps no fields, so each call starts a new
' StringBuilder and returns text with @ placeholders that the caller binds before running it. The
' four selects share one rule, where a key argument of 0 drops its condition, while the update and
' delete always compare all six key columns. The insert takes the adjustment id from its caller,
' and the next-id query is one way to get it.
Imports System.Text

''' <summary>
''' Builds SQL text for the adjustment records read from acquirer statement files. A record is
''' keyed by six columns: acquirer, adjustment, file, sales summary, adjustment type and
''' establishment number.
''' </summary>
Friend Class AjusteEDIDALSQL

#Region "Obtenção de SQL de criação/consulta/remoção dos dados"

    ''' <summary>
    ''' Gives the next adjustment id as the highest stored id plus one. IsNull makes an empty
    ''' table give 1, and a table whose highest id is 41 gives 42. The value is not reserved by
    ''' this query.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        ' The class holds no state, so this text is the same on every call and can be built at any
        ' time.
        Dim sql As New StringBuilder

        ' Max skips NULLs and gives NULL only when there is no row to read, which is the case
        ' IsNull catches; the + 1 is applied after that replacement.
        sql.AppendLine("Select IsNull(Max(IdAjusteEDI),0) + 1 ")
        ' Unlike the selects below, this FROM line carries no NoLock hint, so it reads under the
        ' session's own isolation level.
        sql.AppendLine("From   AjusteEDI")

        ' The result is a single value in one row and one column.
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Each filter left at 0 adds no condition, so all zeros read the whole table. Filters are
    ''' joined with And in a fixed order. Only the placeholders for nonzero filters appear in
    ''' the text, so at least those must be bound.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal IdAdministradoraCartao As Int32 = 0, _
                                               Optional ByVal IdAjusteEDI As Int32 = 0, _
                                               Optional ByVal IdArquivoEDI As Int32 = 0, _
                                               Optional ByVal IdResumoDeVenda As Int32 = 0, _
                                               Optional ByVal IdTipoAjusteEDI As Int32 = 0, _
                                               Optional ByVal NoEstabelecimento As Int32 = 0) As String
        'Inicializa o stringbuilder
        Dim sql As New System.Text.StringBuilder

        ' AppendLine ends each fragment with a line break, which SQL treats as whitespace, so
        ' fragments such as SELECT and the first column name stay apart without extra spaces.
        sql.AppendLine("SELECT ")
        ' Columns come in a fixed alphabetical order; a caller reading them by ordinal finds
        ' DsComprovanteVendaOriginal at 0, VlAjusteEDI at 15 and No_CheckSum at 16.
        sql.AppendLine("       AjusteEDI.DsComprovanteVendaOriginal,")
        sql.AppendLine("       AjusteEDI.DsNumeroCartao,")
        sql.AppendLine("       AjusteEDI.DsNumeroDocumento,")
        sql.AppendLine("       AjusteEDI.DsTerminal,")
        sql.AppendLine("       AjusteEDI.DtPagamentoOriginal,")
        sql.AppendLine("       AjusteEDI.DtSolicitacaoCancelamento,")
        sql.AppendLine("       AjusteEDI.DtTransacaoOriginal,")
        sql.AppendLine("       AjusteEDI.IdAdministradoraCartao,")
        sql.AppendLine("       AjusteEDI.IdAjusteEDI,")
        sql.AppendLine("       AjusteEDI.IdArquivoEDI,")
        sql.AppendLine("       AjusteEDI.IdResumoDeVenda,")
        sql.AppendLine("       AjusteEDI.IdTipoAjusteEDI,")
        sql.AppendLine("       AjusteEDI.NoEstabelecimento,")
        sql.AppendLine("       AjusteEDI.NoResumoDeVendaOriginal,")
        sql.AppendLine("       AjusteEDI.NoTipoAjusteEDI,")
        ' This comma is needed because the checksum column follows; in _existeSQLSelect the same
        ' column is last and has none.
        sql.AppendLine("       AjusteEDI.VlAjusteEDI,")
        ' The checksum is taken over every column of the row. It lets a stored row be compared
        ' with a later read of the same row, though different rows can share a checksum.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' NoLock reads without taking shared locks, so the result can include rows that other
        ' transactions have written but not yet committed.
        sql.AppendLine("FROM   AjusteEDI With (NoLock)")
        ' The first nonzero filter is written after WHERE and each later one after And. For
        ' example, file 7 and type 2 give WHERE, the file test, And, then the type test.
        Dim bWhere As Boolean
        ' Only an exact 0 skips the filter; a negative argument is nonzero and adds an equality
        ' test like any other value.
        If (IdAdministradoraCartao <> 0) Then
            If (Not (bWhere)) Then
                ' WHERE and its condition go on separate lines; the line break between them is
                ' enough to keep the text valid.
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' The placeholder carries the column's own name, so the caller binds a parameter
            ' called @IdAdministradoraCartao with the value it passed here.
            sql.AppendLine("AjusteEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
        End If
        If (IdAjusteEDI <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Passing only IdAjusteEDI = 5 produces WHERE followed by this single test, matching
            ' every row with that adjustment id whatever its other key values.
            sql.AppendLine("AjusteEDI.IdAjusteEDI=@IdAjusteEDI")
        End If
        If (IdArquivoEDI <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AjusteEDI.IdArquivoEDI=@IdArquivoEDI")
        End If
        ' File and sales summary filters join the others by And, so file 7 with summary 3 returns
        ' only rows that have both values.
        If (IdResumoDeVenda <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AjusteEDI.IdResumoDeVenda=@IdResumoDeVenda")
        End If
        ' A type filter alone, say type 2, matches every adjustment of that type across all files
        ' and acquirers.
        If (IdTipoAjusteEDI <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AjusteEDI.IdTipoAjusteEDI=@IdTipoAjusteEDI")
        End If
        ' And is always written before a condition and never after one, so the text cannot end in
        ' a dangling And whichever filters are set.
        If (NoEstabelecimento <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AjusteEDI.NoEstabelecimento=@NoEstabelecimento")
        End If

        ' With no nonzero filter the text ends at the FROM line and the query returns every row of
        ' the table.
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Gives the same text as _consultarSQLSelect, but every filter must be passed. The ByRef
    ''' arguments are only read here and are never changed.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef IdAdministradoraCartao As Int32, _
                                           ByRef IdAjusteEDI As Int32, _
                                           ByRef IdArquivoEDI As Int32, _
                                           ByRef IdResumoDeVenda As Int32, _
                                           ByRef IdTipoAjusteEDI As Int32, _
                                           ByRef NoEstabelecimento As Int32) As String
        'Inicializa o stringbuilder
        Dim sql As New System.Text.StringBuilder

        ' The four selects repeat the same column list and filter blocks, so adding a column or
        ' key filter in one of them has to be repeated in the others to keep their results alike.
        sql.AppendLine("SELECT ")
        sql.AppendLine("       AjusteEDI.DsComprovanteVendaOriginal,")
        sql.AppendLine("       AjusteEDI.DsNumeroCartao,")
        sql.AppendLine("       AjusteEDI.DsNumeroDocumento,")
        sql.AppendLine("       AjusteEDI.DsTerminal,")
        sql.AppendLine("       AjusteEDI.DtPagamentoOriginal,")
        sql.AppendLine("       AjusteEDI.DtSolicitacaoCancelamento,")
        sql.AppendLine("       AjusteEDI.DtTransacaoOriginal,")
        sql.AppendLine("       AjusteEDI.IdAdministradoraCartao,")
        sql.AppendLine("       AjusteEDI.IdAjusteEDI,")
        sql.AppendLine("       AjusteEDI.IdArquivoEDI,")
        sql.AppendLine("       AjusteEDI.IdResumoDeVenda,")
        sql.AppendLine("       AjusteEDI.IdTipoAjusteEDI,")
        sql.AppendLine("       AjusteEDI.NoEstabelecimento,")
        sql.AppendLine("       AjusteEDI.NoResumoDeVendaOriginal,")
        sql.AppendLine("       AjusteEDI.NoTipoAjusteEDI,")
        sql.AppendLine("       AjusteEDI.VlAjusteEDI,")
        ' BINARY_CHECKSUM(*) covers every column of the table, including any not named in this
        ' list, so a change to such a column also changes the checksum.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   AjusteEDI With (NoLock)")
        Dim bWhere As Boolean
        If (IdAdministradoraCartao <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                ' The flag lives only inside this call, so each call starts again with no WHERE
                ' written.
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AjusteEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
        End If
        If (IdAjusteEDI <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AjusteEDI.IdAjusteEDI=@IdAjusteEDI")
        End If
        If (IdArquivoEDI <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AjusteEDI.IdArquivoEDI=@IdArquivoEDI")
        End If
        If (IdResumoDeVenda <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AjusteEDI.IdResumoDeVenda=@IdResumoDeVenda")
        End If
        If (IdTipoAjusteEDI <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AjusteEDI.IdTipoAjusteEDI=@IdTipoAjusteEDI")
        End If
        If (NoEstabelecimento <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AjusteEDI.NoEstabelecimento=@NoEstabelecimento")
        End If

        ' The returned text is identical to that of _consultarSQLSelect for the same six values.
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Same filters as _consultarSQLSelect without the checksum column. A 0 still means no
    ''' condition, so all zeros match every row.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef IdAdministradoraCartao As Int32, _
                                            ByRef IdAjusteEDI As Int32, _
                                            ByRef IdArquivoEDI As Int32, _
                                            ByRef IdResumoDeVenda As Int32, _
                                            ByRef IdTipoAjusteEDI As Int32, _
                                            ByRef NoEstabelecimento As Int32) As String
        'Inicializa o stringbuilder
        Dim sql As New System.Text.StringBuilder

        ' A caller can test for a match by whether this read yields any row; the result holds full
        ' row data, not a count.
        sql.AppendLine("SELECT ")
        sql.AppendLine("       AjusteEDI.DsComprovanteVendaOriginal,")
        sql.AppendLine("       AjusteEDI.DsNumeroCartao,")
        sql.AppendLine("       AjusteEDI.DsNumeroDocumento,")
        sql.AppendLine("       AjusteEDI.DsTerminal,")
        sql.AppendLine("       AjusteEDI.DtPagamentoOriginal,")
        sql.AppendLine("       AjusteEDI.DtSolicitacaoCancelamento,")
        sql.AppendLine("       AjusteEDI.DtTransacaoOriginal,")
        sql.AppendLine("       AjusteEDI.IdAdministradoraCartao,")
        sql.AppendLine("       AjusteEDI.IdAjusteEDI,")
        sql.AppendLine("       AjusteEDI.IdArquivoEDI,")
        sql.AppendLine("       AjusteEDI.IdResumoDeVenda,")
        sql.AppendLine("       AjusteEDI.IdTipoAjusteEDI,")
        sql.AppendLine("       AjusteEDI.NoEstabelecimento,")
        sql.AppendLine("       AjusteEDI.NoResumoDeVendaOriginal,")
        sql.AppendLine("       AjusteEDI.NoTipoAjusteEDI,")
        ' No trailing comma here, since this is the last selected column and FROM follows.
        sql.AppendLine("       AjusteEDI.VlAjusteEDI")
        ' Same NoLock hint as the other selects, with the same chance of seeing uncommitted rows.
        sql.AppendLine("FROM   AjusteEDI With (NoLock)")
        Dim bWhere As Boolean
        If (IdAdministradoraCartao <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AjusteEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
        End If
        ' IdAjusteEDI is one key column among six, so passing it alone can still match several
        ' rows that share that id but differ in the other key values.
        If (IdAjusteEDI <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AjusteEDI.IdAjusteEDI=@IdAjusteEDI")
        End If
        If (IdArquivoEDI <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AjusteEDI.IdArquivoEDI=@IdArquivoEDI")
        End If
        If (IdResumoDeVenda <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AjusteEDI.IdResumoDeVenda=@IdResumoDeVenda")
        End If
        If (IdTipoAjusteEDI <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AjusteEDI.IdTipoAjusteEDI=@IdTipoAjusteEDI")
        End If
        If (NoEstabelecimento <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AjusteEDI.NoEstabelecimento=@NoEstabelecimento")
        End If

        ' The SELECT and FROM lines are always present, so the returned text is never empty.
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only checksums, using the same zero-means-no-filter rule. There is no ORDER BY,
    ''' so row order is not defined. Any pairing with rows from another read has to be made by
    ''' key, not by position.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdAdministradoraCartao As Int32, _
                                                     ByRef IdAjusteEDI As Int32, _
                                                     ByRef IdArquivoEDI As Int32, _
                                                     ByRef IdResumoDeVenda As Int32, _
                                                     ByRef IdTipoAjusteEDI As Int32, _
                                                     ByRef NoEstabelecimento As Int32) As String
        'Inicializa o stringbuilder
        Dim sql As New System.Text.StringBuilder

        ' Each matching row gives one integer checksum and nothing else, so the result has as many
        ' rows as _existeSQLSelect would return for the same filters.
        sql.AppendLine("SELECT ")
        ' The alias No_CheckSum matches the one used in the full selects, so code reading by that
        ' name can take it from either result.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   AjusteEDI With (NoLock)")
        Dim bWhere As Boolean
        ' The same six blocks appear in the same order as in the other selects; the order only
        ' affects how the text reads, not which rows match.
        If (IdAdministradoraCartao <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AjusteEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
        End If
        If (IdAjusteEDI <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AjusteEDI.IdAjusteEDI=@IdAjusteEDI")
        End If
        If (IdArquivoEDI <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AjusteEDI.IdArquivoEDI=@IdArquivoEDI")
        End If
        If (IdResumoDeVenda <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AjusteEDI.IdResumoDeVenda=@IdResumoDeVenda")
        End If
        If (IdTipoAjusteEDI <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AjusteEDI.IdTipoAjusteEDI=@IdTipoAjusteEDI")
        End If
        If (NoEstabelecimento <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AjusteEDI.NoEstabelecimento=@NoEstabelecimento")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' The adjustment id is inserted explicitly, so the caller must supply it, for example from
    ''' _consultarSQLSelectIdentificador. Every one of the sixteen placeholders must be bound.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        ' The insert text has no variable parts, so it is the same on every call.
        Dim sql As New System.Text.StringBuilder

        ' The column list and the VALUES list follow the same order, and each placeholder has its
        ' column's name, so a column added to one list needs its twin in the other.
        sql.AppendLine("INSERT INTO AjusteEDI")
        sql.AppendLine("           (DsComprovanteVendaOriginal")
        sql.AppendLine("           ,DsNumeroCartao")
        sql.AppendLine("           ,DsNumeroDocumento")
        sql.AppendLine("           ,DsTerminal")
        sql.AppendLine("           ,DtPagamentoOriginal")
        sql.AppendLine("           ,DtSolicitacaoCancelamento")
        sql.AppendLine("           ,DtTransacaoOriginal")
        sql.AppendLine("           ,IdAdministradoraCartao")
        sql.AppendLine("           ,IdAjusteEDI")
        sql.AppendLine("           ,IdArquivoEDI")
        sql.AppendLine("           ,IdResumoDeVenda")
        sql.AppendLine("           ,IdTipoAjusteEDI")
        sql.AppendLine("           ,NoEstabelecimento")
        sql.AppendLine("           ,NoResumoDeVendaOriginal")
        sql.AppendLine("           ,NoTipoAjusteEDI")
        sql.AppendLine("           ,VlAjusteEDI)")
        sql.AppendLine("VALUES")
        ' Placeholders are matched to bound parameters by name, not by their position in this
        ' list.
        sql.AppendLine("           (@DsComprovanteVendaOriginal")
        sql.AppendLine("           ,@DsNumeroCartao")
        sql.AppendLine("           ,@DsNumeroDocumento")
        sql.AppendLine("           ,@DsTerminal")
        sql.AppendLine("           ,@DtPagamentoOriginal")
        sql.AppendLine("           ,@DtSolicitacaoCancelamento")
        sql.AppendLine("           ,@DtTransacaoOriginal")
        sql.AppendLine("           ,@IdAdministradoraCartao")
        sql.AppendLine("           ,@IdAjusteEDI")
        sql.AppendLine("           ,@IdArquivoEDI")
        sql.AppendLine("           ,@IdResumoDeVenda")
        sql.AppendLine("           ,@IdTipoAjusteEDI")
        sql.AppendLine("           ,@NoEstabelecimento")
        sql.AppendLine("           ,@NoResumoDeVendaOriginal")
        sql.AppendLine("           ,@NoTipoAjusteEDI")
        sql.AppendLine("           ,@VlAjusteEDI)")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' The six key columns appear only in the WHERE clause, so this statement cannot change a
    ''' key. All six must match, and every SET value must be bound, including the ones that are
    ''' unchanged.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New System.Text.StringBuilder

        ' SET covers the ten non-key columns, so every stored non-key value is replaced by what is
        ' bound, even when the caller means to change only one.
        sql.AppendLine("Update AjusteEDI")
        sql.AppendLine("SET    DsComprovanteVendaOriginal = @DsComprovanteVendaOriginal")
        sql.AppendLine("      ,DsNumeroCartao = @DsNumeroCartao")
        sql.AppendLine("      ,DsNumeroDocumento = @DsNumeroDocumento")
        sql.AppendLine("      ,DsTerminal = @DsTerminal")
        sql.AppendLine("      ,DtPagamentoOriginal = @DtPagamentoOriginal")
        sql.AppendLine("      ,DtSolicitacaoCancelamento = @DtSolicitacaoCancelamento")
        sql.AppendLine("      ,DtTransacaoOriginal = @DtTransacaoOriginal")
        ' NoResumoDeVendaOriginal and NoTipoAjusteEDI sit among the non-key columns, so unlike
        ' IdResumoDeVenda and IdTipoAjusteEDI they can be changed here.
        sql.AppendLine("      ,NoResumoDeVendaOriginal = @NoResumoDeVendaOriginal")
        sql.AppendLine("      ,NoTipoAjusteEDI = @NoTipoAjusteEDI")
        sql.AppendLine("      ,VlAjusteEDI = @VlAjusteEDI")
        ' If no row has all six values, the statement changes nothing and raises no error; an
        ' affected count of 0 is the only sign.
        sql.AppendLine("WHERE  IdAdministradoraCartao = @IdAdministradoraCartao")
        sql.AppendLine("       And IdAjusteEDI = @IdAjusteEDI")
        sql.AppendLine("       And IdArquivoEDI = @IdArquivoEDI")
        sql.AppendLine("       And IdResumoDeVenda = @IdResumoDeVenda")
        sql.AppendLine("       And IdTipoAjusteEDI = @IdTipoAjusteEDI")
        ' With equality tests on all six key columns, one call changes only the rows that share
        ' that exact six-value combination.
        sql.AppendLine("       And NoEstabelecimento = @NoEstabelecimento")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Here all six keys are always compared, so a key of 0 matches only rows stored with 0.
    ''' This is unlike the selects, where 0 drops the condition.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New System.Text.StringBuilder

        ' As with the update, a key combination that matches no row deletes nothing and gives an
        ' affected count of 0 without an error.
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   AjusteEDI")
        sql.AppendLine("WHERE  IdAdministradoraCartao = @IdAdministradoraCartao")
        sql.AppendLine("       And IdAjusteEDI = @IdAjusteEDI")
        sql.AppendLine("       And IdArquivoEDI = @IdArquivoEDI")
        sql.AppendLine("       And IdResumoDeVenda = @IdResumoDeVenda")
        sql.AppendLine("       And IdTipoAjusteEDI = @IdTipoAjusteEDI")
        sql.AppendLine("       And NoEstabelecimento = @NoEstabelecimento")

        Return sql.ToString
    End Function

#End Region

End Class
