' Builds SQL text for two stored integrity values on VendaCartaoPorCupomFiscal: one per row, kept
' in No_CheckSumPAF, and one for the table, kept in CheckSumTabela under the table's name. Each
' value comes as a pair: one statement writes the stored value, and one returns the stored value
' minus the recomputed one, where zero means they agree. The per-row statements use the same six
' underscored key parameters as the update and delete in the other part of this class.
Imports System.Data.SqlClient
Imports System.Text

Partial Class VendaCartaoPorCupomFiscalDALSQL

#Region "Métodos Friend"

    ' Função que terá o update do checksum (check de validação do registro)
    ' O checksum é um mecanismo de segurança que guardará uma check de validação do registro.
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        ' Writes No_CheckSumPAF for the row selected by all six key parameters, from
        ' BINARY_CHECKSUM over a fixed literal and the three non-key columns. The row's validation
        ' returns zero only while this value was written after the latest change to those columns.
        Dim wResultado As New StringBuilder
        wResultado.AppendLine("Update VendaCartaoPorCupomFiscal")
        wResultado.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Dt_Aprovacao")
        wResultado.AppendLine("      ,Ic_Aprovado")
        wResultado.AppendLine("      ,Ic_Sincronizado")
        wResultado.AppendLine("WHERE  Cd_Cartao = @Cd_Cartao")
        wResultado.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        wResultado.AppendLine("       And Cd_TipoCartao = @Cd_TipoCartao")
        wResultado.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        wResultado.AppendLine("       And No_CupomFiscal = @No_CupomFiscal")
        wResultado.AppendLine("       And No_Impressora = @No_Impressora")
        Return wResultado.ToString

    End Function

    ' Função que terá o checksum da tabela. 
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim wResultado As New StringBuilder
        wResultado.AppendLine("UPDATE CheckSumTabela")
        ' The table-level value is a row count, not a hash: with 120 rows, No_CheckSum becomes
        ' 120. Count(*) returns 0 for an empty table, so IsNull has no effect here.
        wResultado.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM VendaCartaoPorCupomFiscal)")
        wResultado.AppendLine("WHERE  Nm_Tabela = 'VendaCartaoPorCupomFiscal'")
        Return wResultado.ToString

    End Function

    ' Função que terá a validação do checksum da tabela.
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim wResultado As New StringBuilder
        ' Returns the current row count minus the stored count as Qt_DiferencaCheckSum: 121 rows
        ' against a stored 120 gives 1, and one deleted row gives -1. If CheckSumTabela has no row
        ' for this table, the subquery is NULL and so is the result.
        wResultado.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        wResultado.AppendLine("                             FROM   CheckSumTabela")
        wResultado.AppendLine("                            WHERE  Nm_Tabela = 'VendaCartaoPorCupomFiscal') As Qt_DiferencaCheckSum")
        wResultado.AppendLine("FROM   VendaCartaoPorCupomFiscal")
        Return wResultado.ToString

    End Function

    ' Está função será feita a validação do checksum do registro.
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim wResultado As New StringBuilder
        ' Returns the stored value minus the recomputed one for one row, in an unnamed column.
        ' Zero means the three checked columns still match what was last written, and an empty
        ' result means no row has those keys.
        wResultado.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Dt_Aprovacao")
        wResultado.AppendLine("      ,Ic_Aprovado")
        wResultado.AppendLine("      ,Ic_Sincronizado)")
        wResultado.AppendLine("FROM   VendaCartaoPorCupomFiscal")
        wResultado.AppendLine("WHERE  Cd_Cartao = @Cd_Cartao")
        wResultado.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        wResultado.AppendLine("       And Cd_TipoCartao = @Cd_TipoCartao")
        wResultado.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        wResultado.AppendLine("       And No_CupomFiscal = @No_CupomFiscal")
        wResultado.AppendLine("       And No_Impressora = @No_Impressora")
        Return wResultado.ToString

    End Function

#End Region

End Class
