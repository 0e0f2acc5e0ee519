' Builds the SQL text for TipoRecebimentoAceitoEmTipoVenda, a table keyed by Cd_PessoaUsuaria,
' Cd_TipoRecebimento and Cd_TipoVenda that also carries the Ic_Sincronizado flag. The select
' builders add a condition for each nonzero key, so any combination of keys can filter, while
' update and delete need all three. Further functions maintain and check integrity values. One is
' a per-row No_CheckSumPAF column. The other is a row count stored in CheckSumTabela under this
' table's name. The validation queries return zero only if the matching update statement ran after
' the last change.
Imports System.Text

Friend Class TipoRecebimentoAceitoEmTipoVendaDALSQL
#Region "Identificadores"
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim strSQL As New StringBuilder

        Return strSQL.ToString
    End Function


#End Region

#Region "Select"
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdTipoRecebimento As Byte = 0, Optional ByVal CdTipoVenda As Int32 = 0) As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento,")
        strSQL.AppendLine("       TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda,")
        strSQL.AppendLine("       TipoRecebimentoAceitoEmTipoVenda.Ic_Sincronizado,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   TipoRecebimentoAceitoEmTipoVenda")

        Dim booFoiWhere As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not booFoiWhere Then
                strSQL.AppendLine("WHERE    ")
                booFoiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' CdTipoRecebimento is a Byte, so a real filter value lies between 1 and 255.
        If CdTipoRecebimento <> 0 Then
            If Not booFoiWhere Then
                strSQL.AppendLine("WHERE    ")
                booFoiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento=@CdTipoRecebimento")
        End If

        If CdTipoVenda <> 0 Then
            If Not booFoiWhere Then
                strSQL.AppendLine("WHERE    ")
                booFoiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda=@CdTipoVenda")
        End If

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' All three keys are required arguments, but a zero key still drops its condition. The query
    ''' therefore addresses exactly one row only when all three keys are nonzero. The ByRef
    ''' arguments are never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoRecebimento As Byte, ByRef CdTipoVenda As Int32) As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento,")
        strSQL.AppendLine("       TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda,")
        strSQL.AppendLine("       TipoRecebimentoAceitoEmTipoVenda.Ic_Sincronizado,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   TipoRecebimentoAceitoEmTipoVenda")

        Dim booFoiWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not booFoiWhere Then
                strSQL.AppendLine("WHERE    ")
                booFoiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdTipoRecebimento <> 0 Then
            If Not booFoiWhere Then
                strSQL.AppendLine("WHERE    ")
                booFoiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento=@CdTipoRecebimento")
        End If

        If CdTipoVenda <> 0 Then
            If Not booFoiWhere Then
                strSQL.AppendLine("WHERE    ")
                booFoiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda=@CdTipoVenda")
        End If

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Uses the same filter rules as the lookup but returns no checksum column, so it only answers
    ''' whether matching rows exist.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoRecebimento As Byte, ByRef CdTipoVenda As Int32) As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento,")
        strSQL.AppendLine("       TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda,")
        strSQL.AppendLine("       TipoRecebimentoAceitoEmTipoVenda.Ic_Sincronizado")
        strSQL.AppendLine("FROM   TipoRecebimentoAceitoEmTipoVenda")

        Dim booFoiWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not booFoiWhere Then
                strSQL.AppendLine("WHERE    ")
                booFoiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdTipoRecebimento <> 0 Then
            If Not booFoiWhere Then
                strSQL.AppendLine("WHERE    ")
                booFoiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento=@CdTipoRecebimento")
        End If

        If CdTipoVenda <> 0 Then
            If Not booFoiWhere Then
                strSQL.AppendLine("WHERE    ")
                booFoiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda=@CdTipoVenda")
        End If

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' BINARY_CHECKSUM(*) covers every column of the table, including No_CheckSumPAF. Writing the
    ''' per-row PAF value therefore also changes the No_CheckSum a caller may have read before.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoRecebimento As Byte, ByRef CdTipoVenda As Int32) As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   TipoRecebimentoAceitoEmTipoVenda")

        Dim booFoiWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not booFoiWhere Then
                strSQL.AppendLine("WHERE    ")
                booFoiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdTipoRecebimento <> 0 Then
            If Not booFoiWhere Then
                strSQL.AppendLine("WHERE    ")
                booFoiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento=@CdTipoRecebimento")
        End If

        If CdTipoVenda <> 0 Then
            If Not booFoiWhere Then
                strSQL.AppendLine("WHERE    ")
                booFoiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda=@CdTipoVenda")
        End If

        Return strSQL.ToString

    End Function

#End Region

#Region "Insert"
    Friend Shared Function _consultarSQLInsert() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("INSERT INTO TipoRecebimentoAceitoEmTipoVenda")
        strSQL.AppendLine("           (Cd_PessoaUsuaria")
        strSQL.AppendLine("           ,Cd_TipoRecebimento")
        strSQL.AppendLine("           ,Cd_TipoVenda")
        strSQL.AppendLine("           ,Ic_Sincronizado)")
        strSQL.AppendLine("VALUES")
        strSQL.AppendLine("           (@Cd_PessoaUsuaria")
        strSQL.AppendLine("           ,@Cd_TipoRecebimento")
        strSQL.AppendLine("           ,@Cd_TipoVenda")
        strSQL.AppendLine("           ,@Ic_Sincronizado)")

        Return strSQL.ToString

    End Function

#End Region

#Region "Update"
    ''' <summary>
    ''' Only Ic_Sincronizado can change, since the three keys form the WHERE. Changing a key means
    ''' deleting the row and inserting a new one.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("Update TipoRecebimentoAceitoEmTipoVenda")
        strSQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Cd_TipoRecebimento = @Cd_TipoRecebimento")
        strSQL.AppendLine("       And Cd_TipoVenda = @Cd_TipoVenda")


        Return strSQL.ToString

    End Function
#End Region

#Region "Delete"

    ''' <summary>
    ''' All three key placeholders must be bound; a row is removed only when every key matches.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("DELETE ")
        strSQL.AppendLine("FROM   TipoRecebimentoAceitoEmTipoVenda")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Cd_TipoRecebimento = @Cd_TipoRecebimento")
        strSQL.AppendLine("       And Cd_TipoVenda = @Cd_TipoVenda")


        Return strSQL.ToString

    End Function

#End Region

    ''' <summary>
    ''' Targets No_CheckSumPAF on the single row identified by all three keys. The per-row
    ''' validation compares against this stored value, so it must be rerun whenever Ic_Sincronizado
    ''' changes.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("Update TipoRecebimentoAceitoEmTipoVenda")
        strSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Cd_TipoRecebimento = @Cd_TipoRecebimento")
        strSQL.AppendLine("       And Cd_TipoVenda = @Cd_TipoVenda")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Stores the current row count, not a hash, in CheckSumTabela, so that table must already hold
    ''' a row with this Nm_Tabela. Otherwise the statement updates nothing. With 12 rows present,
    ''' No_CheckSum becomes 12.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("UPDATE CheckSumTabela")
        strSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TipoRecebimentoAceitoEmTipoVenda)")
        strSQL.AppendLine("WHERE  Nm_Tabela = 'TipoRecebimentoAceitoEmTipoVenda'")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Subtracts the stored count from the current count. If the count was stored as 12 and two
    ''' rows were inserted since, the result is 2. An equal number of inserts and deletes still
    ''' gives 0. With no CheckSumTabela row the subquery yields NULL, so the difference is NULL.
    ''' With two such rows the subquery raises an error.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        strSQL.AppendLine("                             FROM   CheckSumTabela")
        strSQL.AppendLine("                            WHERE  Nm_Tabela = 'TipoRecebimentoAceitoEmTipoVenda') As Qt_DiferencaCheckSum")
        strSQL.AppendLine("FROM   TipoRecebimentoAceitoEmTipoVenda")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Takes the absolute value of the stored No_CheckSumPAF, using 0 when it is NULL, and
    ''' subtracts BINARY_CHECKSUM of a fixed literal and Ic_Sincronizado. A result of 0 means the
    ''' stored value matches the flag. If the keys match no row, no row comes back at all.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - BINARY_CHECKSUM('na67ca',Ic_Sincronizado)")
        strSQL.AppendLine("FROM   TipoRecebimentoAceitoEmTipoVenda")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Cd_TipoRecebimento = @Cd_TipoRecebimento")
        strSQL.AppendLine("       And Cd_TipoVenda = @Cd_TipoVenda")

        Return strSQL.ToString

    End Function

End Class
