' Builds SQL text for the RecebimentoFiscal table as plain strings; nothing here opens a
' connection, binds a value or runs a statement, so the caller supplies values under the parameter
' names each text uses. The three full selects and the checksum select share one pattern: a fixed
' column list, then a WHERE assembled from whichever of the two integer keys is nonzero. A
' No_CheckSum value from the full reads can be compared with one from _obterNoCheckSumSQLSelect,
' since all of them alias BINARY_CHECKSUM(*) the same way. Insert, update and delete are fixed
' texts whose key parameters are underscored, such as @Cd_PessoaUsuaria, while the selects use
' @CdPessoaUsuaria, so the two groups need differently named parameters.
Imports System.Text

''' <summary>
''' SQL text for receipt records, identified by Cd_PessoaUsuaria together with
''' No_RecebimentoFiscal. No_Atualizacao is read by the selects but never written by the insert
''' or update here, so its value is left to the database.
''' </summary>
Friend Class RecebimentoFiscalDALSQL


    Friend Shared Function _consultarSQLSelectIdentificador() As String


        Dim str As New StringBuilder



        Return str.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
                                                Optional ByVal NoRecebimentoFiscal As Integer = Nothing) As String
        ' Every piece is added with AppendLine, so line breaks are what separate the tokens;
        ' switching to Append would run words together, for example RecebimentoFiscal and WHERE.
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("SELECT ")
        ' Every selected item ends in a comma except the last, so adding or removing a column must
        ' keep that pattern or the text will not parse.
        Str.AppendLine("       RecebimentoFiscal.Cd_AgenciaRec,")
        Str.AppendLine("       RecebimentoFiscal.Cd_BancoRec,")
        Str.AppendLine("       RecebimentoFiscal.Cd_CgcCpf0,")
        Str.AppendLine("       RecebimentoFiscal.Cd_CgcCpf1,")
        Str.AppendLine("       RecebimentoFiscal.Cd_Cmc7Rec,")
        Str.AppendLine("       RecebimentoFiscal.Cd_ContaRec,")
        Str.AppendLine("       RecebimentoFiscal.Cd_PessoaUsuaria,")
        Str.AppendLine("       RecebimentoFiscal.Cd_Tipo0,")
        Str.AppendLine("       RecebimentoFiscal.Cd_Tipo1,")
        Str.AppendLine("       RecebimentoFiscal.Cd_TipoRecebimento,")
        Str.AppendLine("       RecebimentoFiscal.Dt_Lancamento,")
        Str.AppendLine("       RecebimentoFiscal.Dt_Recebimento,")
        Str.AppendLine("       RecebimentoFiscal.Ic_Sincronizado,")
        Str.AppendLine("       RecebimentoFiscal.Nm_IdDocumentoRec,")
        Str.AppendLine("       RecebimentoFiscal.No_Atualizacao,")
        Str.AppendLine("       RecebimentoFiscal.No_BDFezAtualizacao,")
        Str.AppendLine("       RecebimentoFiscal.No_RecebimentoFiscal,")
        Str.AppendLine("       RecebimentoFiscal.Tp_Operacao,")
        Str.AppendLine("       RecebimentoFiscal.Tx_MoraRec,")
        Str.AppendLine("       RecebimentoFiscal.Vl_Amortizacao,")
        Str.AppendLine("       RecebimentoFiscal.Vl_JurosRec,")
        Str.AppendLine("       RecebimentoFiscal.Vl_Recebimento,")
        ' BINARY_CHECKSUM(*) covers every comparable column of the table, not only the ones
        ' listed above. Columns of a type it cannot compare, such as text or image, do not
        ' affect it. Comparing this value with a later read shows whether the row changed in
        ' between.
        Str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' When both keys are 0 the text ends after this FROM line.
        Str.AppendLine("FROM   RecebimentoFiscal")
        ' The first supplied key writes WHERE and sets this flag; the second writes And. For
        ' example, with both keys given, the text is WHERE
        ' ...Cd_PessoaUsuaria=@CdPessoaUsuaria And
        ' ...No_RecebimentoFiscal=@NoRecebimentoFiscal.
        Dim PrimeiraClausulaWhere As Boolean
        ' Not binds more loosely than =, so this reads as Not (CdPessoaUsuaria = 0): a value of 0
        ' adds no condition, which means a row whose key really is 0 cannot be singled out by key
        ' through this text.
        If (Not CdPessoaUsuaria = Nothing) Then
            If (Not PrimeiraClausulaWhere) Then
                ' WHERE and its condition go on separate lines; the trailing spaces are only
                ' layout.
                Str.AppendLine("WHERE    ")
                PrimeiraClausulaWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("RecebimentoFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' With CdPessoaUsuaria 0 and NoRecebimentoFiscal 15, the block above is skipped, the flag
        ' is still False, and this block writes WHERE followed by the No_RecebimentoFiscal
        ' condition alone.
        If (Not NoRecebimentoFiscal = Nothing) Then
            If (Not PrimeiraClausulaWhere) Then
                Str.AppendLine("WHERE    ")
                PrimeiraClausulaWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("RecebimentoFiscal.No_RecebimentoFiscal=@NoRecebimentoFiscal")
        End If

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but both keys must be passed; 0 still
    ''' means no filter for that key.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimentoFiscal As Integer) As String
        ' ByRef changes nothing for the caller: both keys are only compared with 0 and never
        ' assigned.
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       RecebimentoFiscal.Cd_AgenciaRec,")
        Str.AppendLine("       RecebimentoFiscal.Cd_BancoRec,")
        Str.AppendLine("       RecebimentoFiscal.Cd_CgcCpf0,")
        Str.AppendLine("       RecebimentoFiscal.Cd_CgcCpf1,")
        Str.AppendLine("       RecebimentoFiscal.Cd_Cmc7Rec,")
        Str.AppendLine("       RecebimentoFiscal.Cd_ContaRec,")
        Str.AppendLine("       RecebimentoFiscal.Cd_PessoaUsuaria,")
        Str.AppendLine("       RecebimentoFiscal.Cd_Tipo0,")
        Str.AppendLine("       RecebimentoFiscal.Cd_Tipo1,")
        Str.AppendLine("       RecebimentoFiscal.Cd_TipoRecebimento,")
        Str.AppendLine("       RecebimentoFiscal.Dt_Lancamento,")
        Str.AppendLine("       RecebimentoFiscal.Dt_Recebimento,")
        Str.AppendLine("       RecebimentoFiscal.Ic_Sincronizado,")
        Str.AppendLine("       RecebimentoFiscal.Nm_IdDocumentoRec,")
        Str.AppendLine("       RecebimentoFiscal.No_Atualizacao,")
        Str.AppendLine("       RecebimentoFiscal.No_BDFezAtualizacao,")
        Str.AppendLine("       RecebimentoFiscal.No_RecebimentoFiscal,")
        Str.AppendLine("       RecebimentoFiscal.Tp_Operacao,")
        Str.AppendLine("       RecebimentoFiscal.Tx_MoraRec,")
        Str.AppendLine("       RecebimentoFiscal.Vl_Amortizacao,")
        Str.AppendLine("       RecebimentoFiscal.Vl_JurosRec,")
        Str.AppendLine("       RecebimentoFiscal.Vl_Recebimento,")
        ' The result column is named No_CheckSum here, in _consultarSQLSelect and in
        ' _obterNoCheckSumSQLSelect, so reading it by that name works for all three texts.
        Str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Str.AppendLine("FROM   RecebimentoFiscal")
        Dim PrimeiraClausulaWhere As Boolean
        ' As in _consultarSQLSelect, passing 0 for both keys yields no WHERE, so the text then
        ' returns the whole table rather than no rows.
        If (Not CdPessoaUsuaria = Nothing) Then
            If (Not PrimeiraClausulaWhere) Then
                Str.AppendLine("WHERE    ")
                PrimeiraClausulaWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("RecebimentoFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If (Not NoRecebimentoFiscal = Nothing) Then
            If (Not PrimeiraClausulaWhere) Then
                Str.AppendLine("WHERE    ")
                PrimeiraClausulaWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("RecebimentoFiscal.No_RecebimentoFiscal=@NoRecebimentoFiscal")
        End If

        Return Str.ToString
    End Function
    ''' <summary>
    ''' Same columns and filters as the read, but no checksum is computed.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimentoFiscal As Integer) As String

        ' The text returns full rows rather than a count or a flag, so any check for existence has
        ' to come from whether rows come back when it runs.
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       RecebimentoFiscal.Cd_AgenciaRec,")
        Str.AppendLine("       RecebimentoFiscal.Cd_BancoRec,")
        Str.AppendLine("       RecebimentoFiscal.Cd_CgcCpf0,")
        Str.AppendLine("       RecebimentoFiscal.Cd_CgcCpf1,")
        Str.AppendLine("       RecebimentoFiscal.Cd_Cmc7Rec,")
        Str.AppendLine("       RecebimentoFiscal.Cd_ContaRec,")
        Str.AppendLine("       RecebimentoFiscal.Cd_PessoaUsuaria,")
        Str.AppendLine("       RecebimentoFiscal.Cd_Tipo0,")
        Str.AppendLine("       RecebimentoFiscal.Cd_Tipo1,")
        Str.AppendLine("       RecebimentoFiscal.Cd_TipoRecebimento,")
        Str.AppendLine("       RecebimentoFiscal.Dt_Lancamento,")
        Str.AppendLine("       RecebimentoFiscal.Dt_Recebimento,")
        Str.AppendLine("       RecebimentoFiscal.Ic_Sincronizado,")
        Str.AppendLine("       RecebimentoFiscal.Nm_IdDocumentoRec,")
        Str.AppendLine("       RecebimentoFiscal.No_Atualizacao,")
        Str.AppendLine("       RecebimentoFiscal.No_BDFezAtualizacao,")
        Str.AppendLine("       RecebimentoFiscal.No_RecebimentoFiscal,")
        Str.AppendLine("       RecebimentoFiscal.Tp_Operacao,")
        Str.AppendLine("       RecebimentoFiscal.Tx_MoraRec,")
        Str.AppendLine("       RecebimentoFiscal.Vl_Amortizacao,")
        Str.AppendLine("       RecebimentoFiscal.Vl_JurosRec,")
        ' Vl_Recebimento has no trailing comma because it is the last selected item here; putting
        ' the checksum back after it would need the comma again.
        Str.AppendLine("       RecebimentoFiscal.Vl_Recebimento")
        Str.AppendLine("FROM   RecebimentoFiscal")
        Dim PrimeiraClausulaWhere As Boolean
        If (Not CdPessoaUsuaria = Nothing) Then
            If (Not PrimeiraClausulaWhere) Then
                Str.AppendLine("WHERE    ")
                PrimeiraClausulaWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("RecebimentoFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If (Not NoRecebimentoFiscal = Nothing) Then
            If (Not PrimeiraClausulaWhere) Then
                Str.AppendLine("WHERE    ")
                PrimeiraClausulaWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("RecebimentoFiscal.No_RecebimentoFiscal=@NoRecebimentoFiscal")
        End If

        Return Str.ToString
    End Function
    ''' <summary>
    ''' Returns only the row checksum, to compare with the No_CheckSum read earlier. When only
    ''' one key is given, one value per matching row comes back.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimentoFiscal As Integer) As String
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("SELECT ")
        ' Only the checksum is returned, with no key column, so when several rows match, the
        ' values cannot be tied to their rows from this result alone.
        Str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Str.AppendLine("FROM   RecebimentoFiscal")
        Dim PrimeiraClausulaWhere As Boolean
        ' With both keys 0 there is no WHERE, and the result holds one checksum for every row of
        ' the table.
        If (Not CdPessoaUsuaria = Nothing) Then
            If (Not PrimeiraClausulaWhere) Then
                Str.AppendLine("WHERE    ")
                PrimeiraClausulaWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("RecebimentoFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If (Not NoRecebimentoFiscal = Nothing) Then
            If (Not PrimeiraClausulaWhere) Then
                Str.AppendLine("WHERE    ")
                PrimeiraClausulaWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("RecebimentoFiscal.No_RecebimentoFiscal=@NoRecebimentoFiscal")
        End If

        Return Str.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim str As New System.Text.StringBuilder
        ' The column list and the VALUES list are matched by position, so a column added, removed
        ' or moved in one list must change in the other at the same place; each parameter name is
        ' the column name prefixed with @.
        str.AppendLine("INSERT INTO RecebimentoFiscal")
        str.AppendLine("           (Cd_AgenciaRec")
        str.AppendLine("           ,Cd_BancoRec")
        str.AppendLine("           ,Cd_CgcCpf0")
        str.AppendLine("           ,Cd_CgcCpf1")
        str.AppendLine("           ,Cd_Cmc7Rec")
        str.AppendLine("           ,Cd_ContaRec")
        str.AppendLine("           ,Cd_PessoaUsuaria")
        str.AppendLine("           ,Cd_Tipo0")
        str.AppendLine("           ,Cd_Tipo1")
        str.AppendLine("           ,Cd_TipoRecebimento")
        str.AppendLine("           ,Dt_Lancamento")
        str.AppendLine("           ,Dt_Recebimento")
        str.AppendLine("           ,Ic_Sincronizado")
        str.AppendLine("           ,Nm_IdDocumentoRec")
        str.AppendLine("           ,No_BDFezAtualizacao")
        str.AppendLine("           ,No_RecebimentoFiscal")
        str.AppendLine("           ,Tp_Operacao")
        str.AppendLine("           ,Tx_MoraRec")
        str.AppendLine("           ,Vl_Amortizacao")
        str.AppendLine("           ,Vl_JurosRec")
        ' The closing parenthesis sits on the last line of each list, so a column appended at the
        ' end must take it over in both lists.
        str.AppendLine("           ,Vl_Recebimento)")
        str.AppendLine("VALUES")
        str.AppendLine("           (@Cd_AgenciaRec")
        str.AppendLine("           ,@Cd_BancoRec")
        str.AppendLine("           ,@Cd_CgcCpf0")
        str.AppendLine("           ,@Cd_CgcCpf1")
        str.AppendLine("           ,@Cd_Cmc7Rec")
        str.AppendLine("           ,@Cd_ContaRec")
        ' Unlike the selects, the key parameters here are @Cd_PessoaUsuaria and
        ' @No_RecebimentoFiscal with underscores, so parameters named for a select do not fit this
        ' text.
        str.AppendLine("           ,@Cd_PessoaUsuaria")
        str.AppendLine("           ,@Cd_Tipo0")
        str.AppendLine("           ,@Cd_Tipo1")
        str.AppendLine("           ,@Cd_TipoRecebimento")
        str.AppendLine("           ,@Dt_Lancamento")
        str.AppendLine("           ,@Dt_Recebimento")
        str.AppendLine("           ,@Ic_Sincronizado")
        str.AppendLine("           ,@Nm_IdDocumentoRec")
        str.AppendLine("           ,@No_BDFezAtualizacao")
        str.AppendLine("           ,@No_RecebimentoFiscal")
        str.AppendLine("           ,@Tp_Operacao")
        str.AppendLine("           ,@Tx_MoraRec")
        str.AppendLine("           ,@Vl_Amortizacao")
        str.AppendLine("           ,@Vl_JurosRec")
        str.AppendLine("           ,@Vl_Recebimento)")

        Return str.ToString
    End Function

    ''' <summary>
    ''' The two key columns and No_Atualizacao are not set. The key only locates the row and
    ''' cannot be changed by this statement. Every other column is overwritten, so the caller
    ''' has to bind all parameters, not only the changed ones.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim str As New System.Text.StringBuilder
        ' Each SET value comes from a parameter named after its column, so values bound for the
        ' insert can serve here too, apart from the two keys, which appear only in WHERE.
        str.AppendLine("Update RecebimentoFiscal")
        str.AppendLine("SET    Cd_AgenciaRec = @Cd_AgenciaRec")
        str.AppendLine("      ,Cd_BancoRec = @Cd_BancoRec")
        str.AppendLine("      ,Cd_CgcCpf0 = @Cd_CgcCpf0")
        str.AppendLine("      ,Cd_CgcCpf1 = @Cd_CgcCpf1")
        str.AppendLine("      ,Cd_Cmc7Rec = @Cd_Cmc7Rec")
        str.AppendLine("      ,Cd_ContaRec = @Cd_ContaRec")
        str.AppendLine("      ,Cd_Tipo0 = @Cd_Tipo0")
        str.AppendLine("      ,Cd_Tipo1 = @Cd_Tipo1")
        str.AppendLine("      ,Cd_TipoRecebimento = @Cd_TipoRecebimento")
        str.AppendLine("      ,Dt_Lancamento = @Dt_Lancamento")
        str.AppendLine("      ,Dt_Recebimento = @Dt_Recebimento")
        str.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        str.AppendLine("      ,Nm_IdDocumentoRec = @Nm_IdDocumentoRec")
        str.AppendLine("      ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
        str.AppendLine("      ,Tp_Operacao = @Tp_Operacao")
        str.AppendLine("      ,Tx_MoraRec = @Tx_MoraRec")
        str.AppendLine("      ,Vl_Amortizacao = @Vl_Amortizacao")
        str.AppendLine("      ,Vl_JurosRec = @Vl_JurosRec")
        str.AppendLine("      ,Vl_Recebimento = @Vl_Recebimento")
        ' The conditions are joined with And, so the statement changes only rows matching the full
        ' pair; a pair that matches no row changes nothing and the statement still completes
        ' without error.
        str.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        str.AppendLine("       And No_RecebimentoFiscal = @No_RecebimentoFiscal")

        Return str.ToString
    End Function

    ''' <summary>
    ''' Deletes only rows matching both keys. Rows in RecebimentoDeReceita are not touched by
    ''' this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim str As New System.Text.StringBuilder
        str.AppendLine("DELETE ")
        str.AppendLine("FROM   RecebimentoFiscal")
        ' Both key conditions are always present here; unlike the selects, no zero key drops a
        ' condition, so a bound 0 matches only rows whose key is 0.
        str.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        str.AppendLine("       And No_RecebimentoFiscal = @No_RecebimentoFiscal")

        Return str.ToString
    End Function

End Class
