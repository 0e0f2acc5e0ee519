' Builds the SQL text for ItemReceita rows. It covers reads with optional filters, the next free
' item number, insert, update and delete, plus a set of PAF-ECF checksum statements. The select
' builders add a filter for each non-zero key, using a flag that writes WHERE once and And after
' that, and they bind parameters named without underscores. Insert, update and delete bind
' underscore names such as @Cd_SeqReceita. The PAF functions come in pairs: one pair stores a
' per-row checksum and a table row count, and the other pair returns the difference from those
' stored values, where 0 means they still match. All functions only return strings and share no
' state.
Imports System.Text
Imports System.Data.SqlClient

Friend Class ItemReceitaDALSQL

#Region "Consultar SQL de Consultar"

#Region "Sub Rotinas de Apoio"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQL As New StringBuilder

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns one value: the highest No_ItemReceita for the given user and receipt, plus one. If
    ''' there are no items yet, IsNull turns the NULL maximum into 0, so the result is 1. Example:
    ''' existing items 1, 2 and 4 give 5, so gaps are not reused. The final AppendLine only adds a
    ''' blank line.
    ''' </summary>
    Friend Shared Function _obterNoItemReceitaSQL() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("Select IsNull(Max(No_ItemReceita), 0) + 1")
        SQL.AppendLine("From   ItemReceita")
        SQL.AppendLine("Where  Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("       And Cd_SeqReceita =@CdSeqReceita")
        SQL.AppendLine("")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Each non-zero argument adds one equality filter, and 0 (the default for an omitted Integer)
    ''' drops it. Example: CdPessoaUsuaria=3 and CdSeqReceita=8 with NoItemReceita=0 filters on user
    ''' and receipt, returning all items of that receipt.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(
        Optional ByVal CdPessoaUsuaria As Integer = Nothing,
        Optional ByVal CdSeqReceita As Integer = Nothing,
        Optional ByVal NoItemReceita As Integer = Nothing
        ) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")

        SQL.AppendLine("       ItemReceita.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ItemReceita.Cd_SeqReceita,")
        SQL.AppendLine("       ItemReceita.No_ItemReceita,")
        SQL.AppendLine("       ItemReceita.Cd_CentroDeResultado,")
        SQL.AppendLine("       ItemReceita.Cd_ContaGerencial,")
        SQL.AppendLine("       ItemReceita.Ic_Sincronizado,")
        SQL.AppendLine("       ItemReceita.Nm_HistoricoComplementar,")
        SQL.AppendLine("       ItemReceita.Vl_Lancamento,")

        SQL.AppendLine("       ContaGerencial.Nm_ContaGerencial,")
        SQL.AppendLine("       CentroDeResultado.Nm_CentroDeResultado,")

        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ItemReceita")
        ' Here the Receita join matches Receita.Cd_SeqReceita to ItemReceita.Cd_SeqReceita. Items
        ' with no matching Receita row are left out.
        SQL.AppendLine("       INNER JOIN Receita On Receita.Cd_PessoaUsuaria = ItemReceita.Cd_PessoaUsuaria")
        SQL.AppendLine("                         And Receita.Cd_SeqReceita = ItemReceita.Cd_SeqReceita")

        ' The LEFT JOINs keep items whose account or result centre is blank or missing.
        ' Nm_ContaGerencial and Nm_CentroDeResultado then come back NULL, so readers of these
        ' columns must accept DBNull.
        SQL.AppendLine("       LEFT JOIN ContaGerencial On ContaGerencial.Cd_PessoaUsuaria = ItemReceita.Cd_PessoaUsuaria")
        SQL.AppendLine("                                And ContaGerencial.Cd_ContaGerencial = ItemReceita.Cd_ContaGerencial")

        SQL.AppendLine("       LEFT JOIN CentroDeResultado On CentroDeResultado.Cd_PessoaUsuaria = ItemReceita.Cd_PessoaUsuaria")
        SQL.AppendLine("                                And CentroDeResultado.Cd_CentroDeResultado = ItemReceita.Cd_CentroDeResultado")

        Dim InicioWhere As Boolean

        If Not CdPessoaUsuaria = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemReceita.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If Not CdSeqReceita = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemReceita.Cd_SeqReceita=@CdSeqReceita")
        End If

        If Not NoItemReceita = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemReceita.No_ItemReceita=@NoItemReceita")
        End If

        ' When CdSeqReceita is set, the same value is also applied to the joined Receita row,
        ' reusing @CdSeqReceita. No extra parameter has to be bound.
        If Not CdSeqReceita = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("Receita.Cd_SeqReceita=@CdSeqReceita")
        End If


        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Differs from _consultarSQLSelect in its Receita join: it compares Receita.No_Receita with
    ''' ItemReceita.Cd_SeqReceita, and it has no second Receita filter. It can therefore return a
    ''' different set of rows for the same keys. The ByRef arguments are only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdSeqReceita As Integer, ByRef NoItemReceita As Integer) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")

        SQL.AppendLine("       ItemReceita.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ItemReceita.Cd_SeqReceita,")
        SQL.AppendLine("       ItemReceita.No_ItemReceita,")
        SQL.AppendLine("       ItemReceita.Cd_CentroDeResultado,")
        SQL.AppendLine("       ItemReceita.Cd_ContaGerencial,")
        SQL.AppendLine("       ItemReceita.Ic_Sincronizado,")
        SQL.AppendLine("       ItemReceita.Nm_HistoricoComplementar,")
        SQL.AppendLine("       ItemReceita.Vl_Lancamento,")

        SQL.AppendLine("       ContaGerencial.Nm_ContaGerencial,")
        SQL.AppendLine("       CentroDeResultado.Nm_CentroDeResultado,")

        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ItemReceita")
        SQL.AppendLine("       INNER JOIN Receita On Receita.Cd_PessoaUsuaria = ItemReceita.Cd_PessoaUsuaria")
        SQL.AppendLine("                         And Receita.No_Receita = ItemReceita.Cd_SeqReceita")

        SQL.AppendLine("       LEFT JOIN ContaGerencial On ContaGerencial.Cd_PessoaUsuaria = ItemReceita.Cd_PessoaUsuaria")
        SQL.AppendLine("                                And ContaGerencial.Cd_ContaGerencial = ItemReceita.Cd_ContaGerencial")

        SQL.AppendLine("       LEFT JOIN CentroDeResultado On CentroDeResultado.Cd_PessoaUsuaria = ItemReceita.Cd_PessoaUsuaria")
        SQL.AppendLine("                                   And CentroDeResultado.Cd_CentroDeResultado = ItemReceita.Cd_CentroDeResultado")

        Dim InicioWhere As Boolean

        If Not CdPessoaUsuaria = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemReceita.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If Not CdSeqReceita = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemReceita.Cd_SeqReceita=@CdSeqReceita")
        End If

        If Not NoItemReceita = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemReceita.No_ItemReceita=@NoItemReceita")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Reads ItemReceita alone, with no joins and no checksum. An item is found even when its
    ''' Receita, account or result centre rows are missing.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdSeqReceita As Integer, ByRef NoItemReceita As Integer) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")

        SQL.AppendLine("       ItemReceita.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ItemReceita.Cd_CentroDeResultado,")
        SQL.AppendLine("       ItemReceita.Cd_ContaGerencial,")
        SQL.AppendLine("       ItemReceita.Cd_SeqReceita,")
        SQL.AppendLine("       ItemReceita.Ic_Sincronizado,")
        SQL.AppendLine("       ItemReceita.Nm_HistoricoComplementar,")
        SQL.AppendLine("       ItemReceita.No_ItemReceita,")
        SQL.AppendLine("       ItemReceita.Vl_Lancamento")

        SQL.AppendLine("FROM   ItemReceita")

        Dim InicioWhere As Boolean

        If Not CdPessoaUsuaria = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemReceita.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If Not CdSeqReceita = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemReceita.Cd_SeqReceita=@CdSeqReceita")
        End If

        If Not NoItemReceita = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemReceita.No_ItemReceita=@NoItemReceita")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns only No_CheckSum, using the same joins and filters as _obterSQLSelect. A caller
    ''' comparing it with the value from that function hashes the same row shape.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdSeqReceita As Integer, ByRef NoItemReceita As Integer) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")

        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ItemReceita")
        SQL.AppendLine("       INNER JOIN Receita On Receita.Cd_PessoaUsuaria = ItemReceita.Cd_PessoaUsuaria")
        SQL.AppendLine("                         And Receita.No_Receita = ItemReceita.Cd_SeqReceita")

        SQL.AppendLine("       LEFT JOIN ContaGerencial On ContaGerencial.Cd_PessoaUsuaria = ItemReceita.Cd_PessoaUsuaria")
        SQL.AppendLine("                                And ContaGerencial.Cd_ContaGerencial = ItemReceita.Cd_ContaGerencial")

        SQL.AppendLine("       LEFT JOIN CentroDeResultado On CentroDeResultado.Cd_PessoaUsuaria = ItemReceita.Cd_PessoaUsuaria")
        SQL.AppendLine("                                   And CentroDeResultado.Cd_CentroDeResultado = ItemReceita.Cd_CentroDeResultado")

        Dim InicioWhere As Boolean

        If Not CdPessoaUsuaria = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemReceita.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If Not CdSeqReceita = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemReceita.Cd_SeqReceita=@CdSeqReceita")
        End If

        If Not NoItemReceita = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemReceita.No_ItemReceita=@NoItemReceita")
        End If

        Return SQL.ToString

    End Function

#End Region

#End Region

#Region "Consultar SQL de Incluir"

    ''' <summary>
    ''' No_ItemReceita is a plain parameter, not generated by the database. The caller must supply a
    ''' value, for example the result of _obterNoItemReceitaSQL for the same user and receipt.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("INSERT INTO ItemReceita")
        SQL.AppendLine("           (Cd_CentroDeResultado")
        SQL.AppendLine("           ,Cd_ContaGerencial")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_SeqReceita")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Nm_HistoricoComplementar")
        SQL.AppendLine("           ,No_ItemReceita")
        SQL.AppendLine("           ,Vl_Lancamento)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_CentroDeResultado")
        SQL.AppendLine("           ,@Cd_ContaGerencial")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Cd_SeqReceita")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Nm_HistoricoComplementar")
        SQL.AppendLine("           ,@No_ItemReceita")
        SQL.AppendLine("           ,@Vl_Lancamento)")

        Return SQL.ToString

    End Function

#End Region

#Region "Consultar SQL de Alterar"

    ''' <summary>
    ''' The three key columns are matched in the WHERE and never set, so an item keeps its user,
    ''' receipt and item number. Only the account, result centre, sync flag, history text and amount
    ''' change.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("Update ItemReceita")
        SQL.AppendLine("SET    Cd_CentroDeResultado = @Cd_CentroDeResultado")
        SQL.AppendLine("      ,Cd_ContaGerencial = @Cd_ContaGerencial")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_HistoricoComplementar = @Nm_HistoricoComplementar")
        SQL.AppendLine("      ,Vl_Lancamento = @Vl_Lancamento")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_SeqReceita = @Cd_SeqReceita")
        SQL.AppendLine("       And No_ItemReceita = @No_ItemReceita")

        Return SQL.ToString

    End Function

#End Region

#Region "Consultar SQL de Excluir"

    ''' <summary>
    ''' Deletes exactly the rows matching all three keys. A 0 key is matched literally rather than
    ''' skipped, unlike in the select builders.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   ItemReceita")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_SeqReceita = @Cd_SeqReceita")
        SQL.AppendLine("       And No_ItemReceita = @No_ItemReceita")

        Return SQL.ToString

    End Function

#End Region

#Region "Auxiliar PAF - ECF"

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM of a fixed string literal plus five columns.
    ''' Cd_CentroDeResultado, Cd_SeqReceita and No_ItemReceita are not in the hash, so changing them
    ''' does not alter the value. The WHERE has no Cd_PessoaUsuaria, so every user's row with these
    ''' two numbers is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("Update ItemReceita")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_ContaGerencial")
        SQL.AppendLine("      ,Cd_PessoaUsuaria")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_HistoricoComplementar")
        SQL.AppendLine("      ,Vl_Lancamento)")
        SQL.AppendLine("WHERE  Cd_SeqReceita = @Cd_SeqReceita")
        SQL.AppendLine("       And No_ItemReceita = @No_ItemReceita")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Records the current ItemReceita row count in the CheckSumTabela row named 'ItemReceita'. If
    ''' that row does not exist, the update affects nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ItemReceita)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'ItemReceita'")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count. Example: stored 10 and 12 rows now
    ''' gives 2, and a deletion gives a negative value. The result is NULL if CheckSumTabela has no
    ''' 'ItemReceita' row.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'ItemReceita') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   ItemReceita")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Recomputes the same hash as _selectUpDateCheckSumDeRegistroPAFSQL and subtracts it from the
    ''' stored No_CheckSumPAF. The result is 0 while those five columns are unchanged since the last
    ''' store. Any other value means a hashed column or the stored value changed. The result is NULL
    ''' when nothing has been stored yet, and there is one row per matching user.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_ContaGerencial")
        SQL.AppendLine("      ,Cd_PessoaUsuaria")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_HistoricoComplementar")
        SQL.AppendLine("      ,Vl_Lancamento)")
        SQL.AppendLine("FROM   ItemReceita")
        SQL.AppendLine("WHERE  Cd_SeqReceita = @Cd_SeqReceita")
        SQL.AppendLine("       And No_ItemReceita = @No_ItemReceita")

        Return SQL.ToString

    End Function

#End Region

End Class
