Friend Class ItemDespesaDALSQL

#Region "Métodos Assinados"

#Region "Métodos de Consulta"

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim _sql As New System.Text.StringBuilder

        Return _sql.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0, _
                                                Optional ByVal CdSeqDespesa As Integer = 0, _
                                                Optional ByVal NoItemDespesa As Integer = 0) As String
        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       ItemDespesa.Cd_PessoaUsuaria,")
        _sql.AppendLine("       ItemDespesa.Cd_SeqDespesa,")
        _sql.AppendLine("       ItemDespesa.No_ItemDespesa,")
        _sql.AppendLine("       ItemDespesa.Cd_CentroDeResultado,")
        _sql.AppendLine("       ItemDespesa.Cd_ContaGerencial,")
        _sql.AppendLine("       ItemDespesa.Nm_HistoricoComplementar,")
        _sql.AppendLine("       ItemDespesa.Ic_Sincronizado,")
        _sql.AppendLine("       ItemDespesa.Vl_Lancamento,")
        _sql.AppendLine("       ContaGerencial.Nm_ContaGerencial,")
        _sql.AppendLine("       CentroDeResultado.Nm_CentroDeResultado,")
        ' BINARY_CHECKSUM(*) covers every column of all three joined tables, not just the listed
        ' ones. A change to the account or cost centre row therefore changes it too.
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ItemDespesa")
        ' Inner joins drop any item whose account or cost centre has no row for the same user, so
        ' such items never appear in this list.
        _sql.AppendLine("       INNER JOIN ContaGerencial On ContaGerencial.Cd_PessoaUsuaria = ItemDespesa.Cd_PessoaUsuaria")
        _sql.AppendLine("       And ContaGerencial.Cd_ContaGerencial = ItemDespesa.Cd_ContaGerencial")
        _sql.AppendLine("       INNER JOIN CentroDeResultado On CentroDeResultado.Cd_PessoaUsuaria = ItemDespesa.Cd_PessoaUsuaria")
        _sql.AppendLine("       And CentroDeResultado.Cd_CentroDeResultado = ItemDespesa.Cd_CentroDeResultado")

#Region "Condição"
        ' The flag makes the first active filter open the WHERE and every later one start with
        ' And. The blocks can be reordered without changing which rows match.
        Dim contador As Boolean
        If CdPessoaUsuaria <> 0 Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            ' The parameter name has no underscore, unlike the insert, update and delete
            ' statements, so a parameter added as @Cd_PessoaUsuaria does not satisfy this
            ' condition.
            _sql.AppendLine("ItemDespesa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdSeqDespesa <> 0 Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemDespesa.Cd_SeqDespesa=@CdSeqDespesa")
        End If
        If NoItemDespesa <> 0 Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemDespesa.No_ItemDespesa=@NoItemDespesa")
        End If
#End Region


        ' With all three arguments at 0, no WHERE is emitted and the query returns the joined
        ' items of every user.
        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Builds the same text as _consultarSQLSelect. The ByRef arguments are only read, never
    ''' assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdSeqDespesa As Integer, ByRef NoItemDespesa As Integer) As String
        ' The column list, joins and filter repeat _consultarSQLSelect line for line. A change to
        ' one must be copied to the other, or the two results stop being interchangeable and their
        ' No_CheckSum values stop matching.
        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       ItemDespesa.Cd_PessoaUsuaria,")
        _sql.AppendLine("       ItemDespesa.Cd_SeqDespesa,")
        _sql.AppendLine("       ItemDespesa.No_ItemDespesa,")
        _sql.AppendLine("       ItemDespesa.Cd_CentroDeResultado,")
        _sql.AppendLine("       ItemDespesa.Cd_ContaGerencial,")
        _sql.AppendLine("       ItemDespesa.Nm_HistoricoComplementar,")
        _sql.AppendLine("       ItemDespesa.Ic_Sincronizado,")
        _sql.AppendLine("       ItemDespesa.Vl_Lancamento,")
        _sql.AppendLine("       ContaGerencial.Nm_ContaGerencial,")
        _sql.AppendLine("       CentroDeResultado.Nm_CentroDeResultado,")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ItemDespesa")
        _sql.AppendLine("       INNER JOIN ContaGerencial On ContaGerencial.Cd_PessoaUsuaria = ItemDespesa.Cd_PessoaUsuaria")
        _sql.AppendLine("       And ContaGerencial.Cd_ContaGerencial = ItemDespesa.Cd_ContaGerencial")
        _sql.AppendLine("       INNER JOIN CentroDeResultado On CentroDeResultado.Cd_PessoaUsuaria = ItemDespesa.Cd_PessoaUsuaria")
        _sql.AppendLine("       And CentroDeResultado.Cd_CentroDeResultado = ItemDespesa.Cd_CentroDeResultado")

#Region "Condição"
        Dim contador As Boolean
        If CdPessoaUsuaria <> 0 Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemDespesa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdSeqDespesa <> 0 Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemDespesa.Cd_SeqDespesa=@CdSeqDespesa")
        End If
        If NoItemDespesa <> 0 Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemDespesa.No_ItemDespesa=@NoItemDespesa")
        End If
#End Region


        Return _sql.ToString
    End Function


    ''' <summary>
    ''' There are no joins and no checksum here, so an item is found even when its account or cost
    ''' centre row is missing. As in the other filters, a zero argument adds no condition.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdSeqDespesa As Integer, ByRef NoItemDespesa As Integer) As String
        Dim _sql As New System.Text.StringBuilder

        ' The columns come in a different order from the two joined selects, and Ic_Sincronizado
        ' is left out, so code that reads this result by position cannot share a reader with them.
        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       ItemDespesa.Cd_PessoaUsuaria,")
        _sql.AppendLine("       ItemDespesa.Cd_CentroDeResultado,")
        _sql.AppendLine("       ItemDespesa.Cd_ContaGerencial,")
        _sql.AppendLine("       ItemDespesa.Cd_SeqDespesa,")
        _sql.AppendLine("       ItemDespesa.Nm_HistoricoComplementar,")
        _sql.AppendLine("       ItemDespesa.No_ItemDespesa,")
        _sql.AppendLine("       ItemDespesa.Vl_Lancamento")
        _sql.AppendLine("FROM   ItemDespesa")

#Region "Condição"
        Dim contador As Boolean
        If CdPessoaUsuaria <> 0 Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemDespesa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdSeqDespesa <> 0 Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemDespesa.Cd_SeqDespesa=@CdSeqDespesa")
        End If
        If NoItemDespesa <> 0 Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemDespesa.No_ItemDespesa=@NoItemDespesa")
        End If
#End Region

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Keeps the same FROM and joins as the select queries. Without them BINARY_CHECKSUM(*) would
    ''' run over a different set of columns and could not be compared with the No_CheckSum those
    ''' queries return.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdSeqDespesa As Integer, ByRef NoItemDespesa As Integer) As String
        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("SELECT ")
        ' Only the checksum column is returned, so with all three keys filled the result can be
        ' compared with a No_CheckSum read earlier from _consultarSQLSelect or _obterSQLSelect to
        ' see whether the item or its joined rows have changed since then.
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ItemDespesa")
        _sql.AppendLine("       INNER JOIN ContaGerencial On ContaGerencial.Cd_PessoaUsuaria = ItemDespesa.Cd_PessoaUsuaria")
        _sql.AppendLine("       And ContaGerencial.Cd_ContaGerencial = ItemDespesa.Cd_ContaGerencial")
        _sql.AppendLine("       INNER JOIN CentroDeResultado On CentroDeResultado.Cd_PessoaUsuaria = ItemDespesa.Cd_PessoaUsuaria")
        _sql.AppendLine("       And CentroDeResultado.Cd_CentroDeResultado = ItemDespesa.Cd_CentroDeResultado")

#Region "Condição"
        Dim contador As Boolean
        If CdPessoaUsuaria <> 0 Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemDespesa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdSeqDespesa <> 0 Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemDespesa.Cd_SeqDespesa=@CdSeqDespesa")
        End If
        If NoItemDespesa <> 0 Then
            If contador = False Then
                _sql.AppendLine("WHERE    ")
                contador = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemDespesa.No_ItemDespesa=@NoItemDespesa")
        End If
#End Region
        Return _sql.ToString
    End Function

#End Region

#Region "Métodos Alteração de dados"

    ''' <summary>
    ''' Ic_Sincronizado is not in the column list, so a new row gets whatever the table supplies for
    ''' it.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        ' Every value, No_ItemDespesa included, comes from a parameter, and the statement does not
        ' generate an item number. The caller can get the next free one beforehand from
        ' _obeterNoItemDespesa and bind it as @No_ItemDespesa.
        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("INSERT INTO ItemDespesa")
        _sql.AppendLine("           (Cd_CentroDeResultado")
        _sql.AppendLine("           ,Cd_ContaGerencial")
        _sql.AppendLine("           ,Cd_PessoaUsuaria")
        _sql.AppendLine("           ,Cd_SeqDespesa")
        _sql.AppendLine("           ,Nm_HistoricoComplementar")
        _sql.AppendLine("           ,No_ItemDespesa")
        _sql.AppendLine("           ,Vl_Lancamento)")
        _sql.AppendLine("VALUES")
        _sql.AppendLine("           (@Cd_CentroDeResultado")
        _sql.AppendLine("           ,@Cd_ContaGerencial")
        _sql.AppendLine("           ,@Cd_PessoaUsuaria")
        _sql.AppendLine("           ,@Cd_SeqDespesa")
        _sql.AppendLine("           ,@Nm_HistoricoComplementar")
        _sql.AppendLine("           ,@No_ItemDespesa")
        _sql.AppendLine("           ,@Vl_Lancamento)")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Only the non-key columns change. The three columns in the WHERE pick the row and cannot be
    ''' altered by this statement, and Ic_Sincronizado keeps its current value.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim _sql As New System.Text.StringBuilder

        ' If no row matches the three keys, the statement affects zero rows and raises no error,
        ' so the caller must check the affected-row count to learn that nothing was updated.
        _sql.AppendLine("Update ItemDespesa")
        _sql.AppendLine("SET    Cd_CentroDeResultado = @Cd_CentroDeResultado")
        _sql.AppendLine("      ,Cd_ContaGerencial = @Cd_ContaGerencial")
        _sql.AppendLine("      ,Nm_HistoricoComplementar = @Nm_HistoricoComplementar")
        _sql.AppendLine("      ,Vl_Lancamento = @Vl_Lancamento")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And Cd_SeqDespesa = @Cd_SeqDespesa")
        _sql.AppendLine("       And No_ItemDespesa = @No_ItemDespesa")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' All three values must match, so rows sharing only the user and expense are left alone.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim _sql As New System.Text.StringBuilder

        ' As with the update, a missing row gives zero affected rows rather than an error.
        _sql.AppendLine("DELETE ")
        _sql.AppendLine("FROM   ItemDespesa")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And Cd_SeqDespesa = @Cd_SeqDespesa")
        _sql.AppendLine("       And No_ItemDespesa = @No_ItemDespesa")

        Return _sql.ToString
    End Function

#End Region

#Region "Métodos PAF (Atualização de CheckSum"

    ''' <summary>
    ''' Stores a per-row value in No_CheckSumPAF. It is computed from a fixed literal and five
    ''' columns, so Cd_CentroDeResultado, Cd_SeqDespesa and No_ItemDespesa are not part of it, and
    ''' changing only the cost centre leaves the stored value valid. The WHERE has no user column,
    ''' so every row with this expense sequence and item number is updated, whichever user it
    ''' belongs to.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("Update ItemDespesa")
        ' BINARY_CHECKSUM depends on the order of its arguments. This literal and column list must
        ' match _selectValidarCheckSumDeRegistroPAFSQL exactly, or every validation returns a
        ' non-zero difference.
        _sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_ContaGerencial")
        _sql.AppendLine("      ,Cd_PessoaUsuaria")
        _sql.AppendLine("      ,Ic_Sincronizado")
        _sql.AppendLine("      ,Nm_HistoricoComplementar")
        _sql.AppendLine("      ,Vl_Lancamento)")
        _sql.AppendLine("WHERE  Cd_SeqDespesa = @Cd_SeqDespesa")
        _sql.AppendLine("       And No_ItemDespesa = @No_ItemDespesa")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Stores the current row count of ItemDespesa, not a checksum, in the CheckSumTabela row named
    ''' 'ItemDespesa'. It must run again after each insert or delete for
    ''' _selectValidarCheckSumDeTabelaPAFSQL to read zero. If that row does not exist, the update
    ''' changes nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("UPDATE CheckSumTabela")
        _sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ItemDespesa)")
        _sql.AppendLine("WHERE  Nm_Tabela = 'ItemDespesa'")

        Return _sql.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim _sql As New System.Text.StringBuilder

        ' Returns the current count minus the stored count. For example, 40 stored and one insert
        ' made without rerunning the update gives 1, and an unrecorded delete gives -1. If no
        ' CheckSumTabela row is named 'ItemDespesa', the subquery yields NULL and so does the
        ' result. If more than one such row exists, the subquery raises an error.
        _sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        _sql.AppendLine("                             FROM   CheckSumTabela")
        _sql.AppendLine("                            WHERE  Nm_Tabela = 'ItemDespesa') As Qt_DiferencaCheckSum")
        _sql.AppendLine("FROM   ItemDespesa")

        Return _sql.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim _sql As New System.Text.StringBuilder

        ' Gives one difference per matching row, and 0 means the five columns still produce the
        ' stored value. A row whose No_ChecksumPAF is NULL yields NULL instead of a number. There
        ' is no user filter, so several rows can come back, and the result column has no alias, so
        ' read it by position.
        _sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_ContaGerencial")
        _sql.AppendLine("      ,Cd_PessoaUsuaria")
        _sql.AppendLine("      ,Ic_Sincronizado")
        _sql.AppendLine("      ,Nm_HistoricoComplementar")
        _sql.AppendLine("      ,Vl_Lancamento)")
        _sql.AppendLine("FROM   ItemDespesa")
        _sql.AppendLine("WHERE  Cd_SeqDespesa = @Cd_SeqDespesa")
        _sql.AppendLine("       And No_ItemDespesa = @No_ItemDespesa")

        Return _sql.ToString
    End Function

#End Region

    Friend Shared Function _obeterNoItemDespesa(CdPessoaUsuaria As Int32, CdSeqDespesa As Int32) As String
        Dim _sql As New System.Text.StringBuilder

        ' Max ignores gaps. With items 1, 2 and 5 under this user and expense, the result is 6.
        ' With no items, Max gives NULL, IsNull turns it into 0, and the result is 1.
        _sql.AppendLine("Select IsNULL(Max(No_ItemDespesa),0) + 1")
        _sql.AppendLine("From   ItemDespesa")
        _sql.AppendLine("Where  Cd_PessoaUsuaria =@CdPessoaUsuaria")
        _sql.AppendLine("       And Cd_SeqDespesa =@CdSeqDespesa")


        Return _sql.ToString
    End Function

#End Region

End Class
