''' <summary>
''' Builds the T-SQL text used to read, insert, update and delete rows of the CargaFila table, and
''' to keep per-row and per-table check values for it. Every method is Shared and only returns a
''' string: callers execute it and bind the named parameters themselves. The select builders share
''' one filtering pattern in which a zero key argument leaves that key out of the WHERE clause. The
''' check-value methods come in pairs: an UPDATE stores a value, and a matching SELECT recomputes it
''' and subtracts, so the stored and recomputed expressions must stay identical.
''' </summary>
Friend Class CargaFilaDALSQL

    ''' <summary>
    ''' Returns the text of an empty StringBuilder, so the result is an empty string.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New System.Text.StringBuilder
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns the full row plus the terminal name for a list or lookup; each argument left at its
    ''' default of 0 drops that filter, so calling with no arguments selects every CargaFila row
    ''' that has a matching terminal.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdCargaFila As Integer = 0, Optional CdPessoaUsuaria As Integer = 0) As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       CargaFila.Cd_Caixa,")
        sql.AppendLine("       CargaFila.Cd_CargaFila,")
        sql.AppendLine("       CargaFila.Cd_PessoaUsuaria,")
        sql.AppendLine("       CargaFila.Cd_SequencialCartaFrete,")
        sql.AppendLine("       CargaFila.Cd_TerminalDescarga,")
        sql.AppendLine("       CargaFila.Cd_Transportadora,")
        sql.AppendLine("       CargaFila.Cd_Veiculo,")
        sql.AppendLine("       CargaFila.Ds_Obervacao,")
        sql.AppendLine("       CargaFila.Dt_ChamadaDescarga,")
        sql.AppendLine("       CargaFila.Dt_Chegada,")
        sql.AppendLine("       CargaFila.Dt_Retorno,")
        sql.AppendLine("       CargaFila.Ic_Sincronizado,")
        sql.AppendLine("       CargaFila.No_ChamadaFila,")
        sql.AppendLine("       CargaFila.No_Ctrc,")
        sql.AppendLine("       CargaFila.No_NotaFiscal,")
        sql.AppendLine("       CargaFila.No_Situacao,")
        sql.AppendLine("       CargaFila.Qt_PesoDestino,")
        sql.AppendLine("       CargaFila.Qt_PesoOrigem,")
        sql.AppendLine("       CargaFila.Vl_Mercadoria,")
        ' Nm_Terminal comes from the joined TerminalDescarga row, so a CargaFila row with no
        ' terminal matching on both Cd_PessoaUsuaria and Cd_TerminalDescarga is left out by the
        ' INNER JOIN.
        sql.AppendLine("       TerminalDescarga.Nm_Terminal,")
        ' BINARY_CHECKSUM(*) is taken over every column of the joined row, so a change to any
        ' CargaFila or TerminalDescarga column normally changes No_CheckSum; equal values do not
        ' prove the rows are equal.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   CargaFila")
        sql.AppendLine("       INNER JOIN TerminalDescarga On TerminalDescarga.Cd_PessoaUsuaria = CargaFila.Cd_PessoaUsuaria ")
        sql.AppendLine("       And TerminalDescarga.Cd_TerminalDescarga = CargaFila.Cd_TerminalDescarga")

        ' flgWHERE starts as False, so the first filter appended opens the WHERE clause and a
        ' later one is joined with And instead.
        Dim flgWHERE As Boolean
        If CdCargaFila <> 0 Then
            If flgWHERE = False Then
                sql.AppendLine("WHERE    ")
                flgWHERE = True
            Else
                sql.AppendLine("         And ")
            End If
            ' The parameter is named @CdCargaFila, without the underscore used by the insert,
            ' update and delete statements, so callers must bind different names for reads and
            ' writes.
            sql.AppendLine("CargaFila.Cd_CargaFila=@CdCargaFila")
        End If

        ' Example: CdCargaFila = 5 and CdPessoaUsuaria = 2 give "WHERE
        ' CargaFila.Cd_CargaFila=@CdCargaFila And CargaFila.Cd_PessoaUsuaria=@CdPessoaUsuaria";
        ' with CdCargaFila = 0 only the second condition follows WHERE.
        If CdPessoaUsuaria <> 0 Then
            If flgWHERE = False Then
                sql.AppendLine("WHERE    ")
                flgWHERE = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CargaFila.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Builds the same statement as _consultarSQLSelect, but both keys must be passed; a zero still
    ''' removes that filter, so passing 0 for both returns all joined rows instead of one. The ByRef
    ''' arguments are only read, never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdCargaFila As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       CargaFila.Cd_Caixa,")
        sql.AppendLine("       CargaFila.Cd_CargaFila,")
        sql.AppendLine("       CargaFila.Cd_PessoaUsuaria,")
        sql.AppendLine("       CargaFila.Cd_SequencialCartaFrete,")
        sql.AppendLine("       CargaFila.Cd_TerminalDescarga,")
        sql.AppendLine("       CargaFila.Cd_Transportadora,")
        sql.AppendLine("       CargaFila.Cd_Veiculo,")
        sql.AppendLine("       CargaFila.Ds_Obervacao,")
        sql.AppendLine("       CargaFila.Dt_ChamadaDescarga,")
        sql.AppendLine("       CargaFila.Dt_Chegada,")
        sql.AppendLine("       CargaFila.Dt_Retorno,")
        sql.AppendLine("       CargaFila.Ic_Sincronizado,")
        sql.AppendLine("       CargaFila.No_ChamadaFila,")
        sql.AppendLine("       CargaFila.No_Ctrc,")
        sql.AppendLine("       CargaFila.No_NotaFiscal,")
        sql.AppendLine("       CargaFila.No_Situacao,")
        sql.AppendLine("       CargaFila.Qt_PesoDestino,")
        sql.AppendLine("       CargaFila.Qt_PesoOrigem,")
        sql.AppendLine("       CargaFila.Vl_Mercadoria,")
        sql.AppendLine("       TerminalDescarga.Nm_Terminal,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   CargaFila")
        sql.AppendLine("       INNER JOIN TerminalDescarga On TerminalDescarga.Cd_PessoaUsuaria = CargaFila.Cd_PessoaUsuaria ")
        sql.AppendLine("       And TerminalDescarga.Cd_TerminalDescarga = CargaFila.Cd_TerminalDescarga")

        Dim flgWHERE As Boolean
        If CdCargaFila <> 0 Then
            If flgWHERE = False Then
                sql.AppendLine("WHERE    ")
                flgWHERE = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CargaFila.Cd_CargaFila=@CdCargaFila")
        End If

        If CdPessoaUsuaria <> 0 Then
            If flgWHERE = False Then
                sql.AppendLine("WHERE    ")
                flgWHERE = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CargaFila.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString
    End Function


    ''' <summary>
    ''' Unlike the other selects, this one reads only CargaFila with no join and no checksum, so a
    ''' row is found even when no matching TerminalDescarga row exists.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCargaFila As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       CargaFila.Cd_PessoaUsuaria,")
        sql.AppendLine("       CargaFila.Cd_Caixa,")
        sql.AppendLine("       CargaFila.Cd_CargaFila,")
        sql.AppendLine("       CargaFila.Cd_SequencialCartaFrete,")
        sql.AppendLine("       CargaFila.Cd_TerminalDescarga,")
        sql.AppendLine("       CargaFila.Cd_Transportadora,")
        sql.AppendLine("       CargaFila.Cd_Veiculo,")
        sql.AppendLine("       CargaFila.Ds_Obervacao,")
        sql.AppendLine("       CargaFila.Dt_ChamadaDescarga,")
        sql.AppendLine("       CargaFila.Dt_Chegada,")
        sql.AppendLine("       CargaFila.Dt_Retorno,")
        sql.AppendLine("       CargaFila.Ic_Sincronizado,")
        sql.AppendLine("       CargaFila.No_ChamadaFila,")
        sql.AppendLine("       CargaFila.No_Ctrc,")
        sql.AppendLine("       CargaFila.No_NotaFiscal,")
        sql.AppendLine("       CargaFila.No_Situacao,")
        sql.AppendLine("       CargaFila.Qt_PesoDestino,")
        sql.AppendLine("       CargaFila.Qt_PesoOrigem,")
        sql.AppendLine("       CargaFila.Vl_Mercadoria")
        sql.AppendLine("FROM   CargaFila")

        Dim flgWHERE As Boolean
        ' Same zero-means-no-filter rule as the other selects: with both keys at 0 the query
        ' returns every CargaFila row.
        If CdCargaFila <> 0 Then
            If flgWHERE = False Then
                sql.AppendLine("WHERE    ")
                flgWHERE = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CargaFila.Cd_CargaFila=@CdCargaFila")
        End If

        If CdPessoaUsuaria <> 0 Then
            If flgWHERE = False Then
                sql.AppendLine("WHERE    ")
                flgWHERE = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CargaFila.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the No_CheckSum column over the same join and filters as _obterSQLSelect, so a
    ''' caller can compare it with a value read earlier without loading the whole row again.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCargaFila As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   CargaFila")
        sql.AppendLine("       INNER JOIN TerminalDescarga On TerminalDescarga.Cd_PessoaUsuaria = CargaFila.Cd_PessoaUsuaria ")
        sql.AppendLine("       And TerminalDescarga.Cd_TerminalDescarga = CargaFila.Cd_TerminalDescarga")

        Dim flgWHERE As Boolean
        ' With both keys given, the result has one checksum per matching row; with a zero key it
        ' can return many rows.
        If CdCargaFila <> 0 Then
            If flgWHERE = False Then
                sql.AppendLine("WHERE    ")
                flgWHERE = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CargaFila.Cd_CargaFila=@CdCargaFila")
        End If

        If CdPessoaUsuaria <> 0 Then
            If flgWHERE = False Then
                sql.AppendLine("WHERE    ")
                flgWHERE = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CargaFila.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Cd_CargaFila and Cd_PessoaUsuaria appear in the column list, so the caller must supply the
    ''' key values; the statement does not generate them.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("INSERT INTO CargaFila")
        sql.AppendLine("           (Cd_Caixa")
        sql.AppendLine("           ,Cd_CargaFila")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_SequencialCartaFrete")
        sql.AppendLine("           ,Cd_TerminalDescarga")
        sql.AppendLine("           ,Cd_Transportadora")
        sql.AppendLine("           ,Cd_Veiculo")
        sql.AppendLine("           ,Ds_Obervacao")
        sql.AppendLine("           ,Dt_ChamadaDescarga")
        sql.AppendLine("           ,Dt_Chegada")
        sql.AppendLine("           ,Dt_Retorno")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_ChamadaFila")
        sql.AppendLine("           ,No_Ctrc")
        sql.AppendLine("           ,No_NotaFiscal")
        sql.AppendLine("           ,No_Situacao")
        sql.AppendLine("           ,Qt_PesoDestino")
        sql.AppendLine("           ,Qt_PesoOrigem")
        sql.AppendLine("           ,Vl_Mercadoria)")
        sql.AppendLine("VALUES")
        ' Each @ parameter matches its column name one to one, and the VALUES order follows the
        ' column list above; adding a column means changing both lists.
        sql.AppendLine("           (@Cd_Caixa")
        sql.AppendLine("           ,@Cd_CargaFila")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_SequencialCartaFrete")
        sql.AppendLine("           ,@Cd_TerminalDescarga")
        sql.AppendLine("           ,@Cd_Transportadora")
        sql.AppendLine("           ,@Cd_Veiculo")
        sql.AppendLine("           ,@Ds_Obervacao")
        sql.AppendLine("           ,@Dt_ChamadaDescarga")
        sql.AppendLine("           ,@Dt_Chegada")
        sql.AppendLine("           ,@Dt_Retorno")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_ChamadaFila")
        sql.AppendLine("           ,@No_Ctrc")
        sql.AppendLine("           ,@No_NotaFiscal")
        sql.AppendLine("           ,@No_Situacao")
        sql.AppendLine("           ,@Qt_PesoDestino")
        sql.AppendLine("           ,@Qt_PesoOrigem")
        sql.AppendLine("           ,@Vl_Mercadoria)")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' The SET list leaves out Cd_CargaFila and Cd_PessoaUsuaria, so this statement cannot change a
    ''' row's key; those two parameters only select the row.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("Update CargaFila")
        sql.AppendLine("SET    Cd_Caixa = @Cd_Caixa")
        sql.AppendLine("      ,Cd_SequencialCartaFrete = @Cd_SequencialCartaFrete")
        sql.AppendLine("      ,Cd_TerminalDescarga = @Cd_TerminalDescarga")
        sql.AppendLine("      ,Cd_Transportadora = @Cd_Transportadora")
        sql.AppendLine("      ,Cd_Veiculo = @Cd_Veiculo")
        sql.AppendLine("      ,Ds_Obervacao = @Ds_Obervacao")
        sql.AppendLine("      ,Dt_ChamadaDescarga = @Dt_ChamadaDescarga")
        sql.AppendLine("      ,Dt_Chegada = @Dt_Chegada")
        sql.AppendLine("      ,Dt_Retorno = @Dt_Retorno")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,No_ChamadaFila = @No_ChamadaFila")
        sql.AppendLine("      ,No_Ctrc = @No_Ctrc")
        sql.AppendLine("      ,No_NotaFiscal = @No_NotaFiscal")
        sql.AppendLine("      ,No_Situacao = @No_Situacao")
        sql.AppendLine("      ,Qt_PesoDestino = @Qt_PesoDestino")
        sql.AppendLine("      ,Qt_PesoOrigem = @Qt_PesoOrigem")
        sql.AppendLine("      ,Vl_Mercadoria = @Vl_Mercadoria")
        ' Both key columns are required in the WHERE clause, so at most the row with that exact
        ' key pair is updated; if none matches, no row changes.
        sql.AppendLine("WHERE  Cd_CargaFila = @Cd_CargaFila")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Deletes by the full key pair, using the underscored parameter names, the same as the update.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   CargaFila")
        sql.AppendLine("WHERE  Cd_CargaFila = @Cd_CargaFila")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return sql.ToString
    End Function

#Region "Códigos referente ao PAF"

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM built from a fixed literal followed by the
    ''' non-key columns of the chosen row; the key columns are not part of the checksum.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("Update CargaFila")
        ' The leading literal and the column order must match
        ' _selectValidarCheckSumDeRegistroPAFSQL exactly, because the validation subtracts one
        ' value from the other and expects zero.
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_Caixa")
        sql.AppendLine("      ,Cd_SequencialCartaFrete")
        sql.AppendLine("      ,Cd_TerminalDescarga")
        sql.AppendLine("      ,Cd_Transportadora")
        sql.AppendLine("      ,Cd_Veiculo")
        sql.AppendLine("      ,Ds_Obervacao")
        sql.AppendLine("      ,Dt_ChamadaDescarga")
        sql.AppendLine("      ,Dt_Chegada")
        sql.AppendLine("      ,Dt_Retorno")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,No_ChamadaFila")
        sql.AppendLine("      ,No_Ctrc")
        sql.AppendLine("      ,No_NotaFiscal")
        sql.AppendLine("      ,No_Situacao")
        sql.AppendLine("      ,Qt_PesoDestino")
        sql.AppendLine("      ,Qt_PesoOrigem")
        sql.AppendLine("      ,Vl_Mercadoria")
        sql.AppendLine("WHERE  Cd_CargaFila = @Cd_CargaFila")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Stores the current row count of CargaFila in the CheckSumTabela row whose Nm_Tabela is
    ''' 'CargaFila'; if that row does not exist, nothing is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        ' The stored value is a plain row count, so it changes on inserts and deletes but not on
        ' updates to existing rows.
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM CargaFila)")
        sql.AppendLine("WHERE  Nm_Tabela = 'CargaFila'")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count as Qt_DiferencaCheckSum: for example,
    ''' 118 rows now against 120 stored gives -2, and 0 means the counts agree.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql As New System.Text.StringBuilder
        ' If CheckSumTabela has no 'CargaFila' row, the subquery yields NULL and so does the whole
        ' difference.
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'CargaFila') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   CargaFila")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns the stored No_ChecksumPAF minus a fresh checksum built the same way as in
    ''' _selectUpDateCheckSumDeRegistroPAFSQL; 0 means the row's non-key columns hash as they did
    ''' when the value was stored.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_Caixa")
        sql.AppendLine("      ,Cd_SequencialCartaFrete")
        sql.AppendLine("      ,Cd_TerminalDescarga")
        sql.AppendLine("      ,Cd_Transportadora")
        sql.AppendLine("      ,Cd_Veiculo")
        sql.AppendLine("      ,Ds_Obervacao")
        sql.AppendLine("      ,Dt_ChamadaDescarga")
        sql.AppendLine("      ,Dt_Chegada")
        sql.AppendLine("      ,Dt_Retorno")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,No_ChamadaFila")
        sql.AppendLine("      ,No_Ctrc")
        sql.AppendLine("      ,No_NotaFiscal")
        sql.AppendLine("      ,No_Situacao")
        sql.AppendLine("      ,Qt_PesoDestino")
        sql.AppendLine("      ,Qt_PesoOrigem")
        sql.AppendLine("      ,Vl_Mercadoria")
        ' Filters on the full key pair, like the per-row update, so the difference refers to a
        ' single row.
        sql.AppendLine("WHERE  Cd_CargaFila = @Cd_CargaFila")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return sql.ToString
    End Function

#End Region

End Class
