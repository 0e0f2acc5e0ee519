' Builds the SQL Server command texts for the ProcessoContaGerencial table, keyed by the single
' column Cd_ProcessoContaGerencial. The texts are returned as strings for the caller to execute
' with bound parameters. The select builders add a WHERE only when the code is nonzero, so 0 lists
' every row. Insert, update and delete address one row by the key. The table-level PAF pair stores
' the row count in CheckSumTabela and later reports how far the current count has drifted from it,
' so the store statement has to follow each insert or delete.
Imports System.Text

Friend Class ProcessoContaGerencialDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String


        Return (New StringBuilder).ToString()

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdProcessoContaGerencial As Integer = 0) As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ProcessoContaGerencial.Cd_ProcessoContaGerencial,")
        SQL.AppendLine("       ProcessoContaGerencial.Ds_ProcessoContaGerencial,")
        SQL.AppendLine("       ProcessoContaGerencial.Ic_Sincronizado,")
        ' The checksum covers all three columns and matches what _obterNoCheckSumSQLSelect
        ' computes for the same code.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ProcessoContaGerencial")

        Dim ClausulaWhere As Boolean


        If CdProcessoContaGerencial <> 0 Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("ProcessoContaGerencial.Cd_ProcessoContaGerencial=@CdProcessoContaGerencial")

        End If


        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect for the same code. The ByRef argument is only
    ''' read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdProcessoContaGerencial As Integer) As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ProcessoContaGerencial.Cd_ProcessoContaGerencial,")
        SQL.AppendLine("       ProcessoContaGerencial.Ds_ProcessoContaGerencial,")
        SQL.AppendLine("       ProcessoContaGerencial.Ic_Sincronizado,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ProcessoContaGerencial")

        Dim ClausulaWhere As Boolean


        If CdProcessoContaGerencial <> 0 Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("ProcessoContaGerencial.Cd_ProcessoContaGerencial=@CdProcessoContaGerencial")

        End If


        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Uses the same filter but returns the three columns without a checksum.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdProcessoContaGerencial As Integer) As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ProcessoContaGerencial.Cd_ProcessoContaGerencial,")
        SQL.AppendLine("       ProcessoContaGerencial.Ds_ProcessoContaGerencial,")
        SQL.AppendLine("       ProcessoContaGerencial.Ic_Sincronizado")
        SQL.AppendLine("FROM   ProcessoContaGerencial")

        Dim ClausulaWhere As Boolean

        If CdProcessoContaGerencial <> 0 Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("ProcessoContaGerencial.Cd_ProcessoContaGerencial=@CdProcessoContaGerencial")
        End If

        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Returns only the checksum, and comparing it with an earlier No_CheckSum shows whether the
    ''' row changed. A code of 0 returns one checksum for each row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdProcessoContaGerencial As Integer) As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ProcessoContaGerencial")

        Dim ClausulaWhere As Boolean


        If CdProcessoContaGerencial <> 0 Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("ProcessoContaGerencial.Cd_ProcessoContaGerencial=@CdProcessoContaGerencial")

        End If


        Return SQL.ToString()

    End Function


    Friend Shared Function _consultarSQLInsert() As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("INSERT INTO ProcessoContaGerencial")
        SQL.AppendLine("           (Cd_ProcessoContaGerencial")
        SQL.AppendLine("           ,Ds_ProcessoContaGerencial")
        SQL.AppendLine("           ,Ic_Sincronizado)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_ProcessoContaGerencial")
        SQL.AppendLine("           ,@Ds_ProcessoContaGerencial")
        SQL.AppendLine("           ,@Ic_Sincronizado)")


        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' The key only locates the row and is never changed by this statement. The description and
    ''' Ic_Sincronizado are overwritten.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("Update ProcessoContaGerencial")
        SQL.AppendLine("SET    Ds_ProcessoContaGerencial = @Ds_ProcessoContaGerencial")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("WHERE  Cd_ProcessoContaGerencial = @Cd_ProcessoContaGerencial")


        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' After a row is removed, the count held in CheckSumTabela is one too high until
    ''' _selectUpDateCheckSumDeTabelaPAFSQL runs.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   ProcessoContaGerencial")
        SQL.AppendLine("WHERE  Cd_ProcessoContaGerencial = @Cd_ProcessoContaGerencial")


        Return SQL.ToString()

    End Function


    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("Update EventoNFe")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ds_ChaveNfe")
        SQL.AppendLine("      ,Ds_CnpjOuCpf")
        SQL.AppendLine("      ,Ds_Evento")
        SQL.AppendLine("      ,Ds_Protocolo")
        SQL.AppendLine("      ,Hr_Autorizacao")
        SQL.AppendLine("      ,Hr_Evento")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,No_SequenciaEvento")
        SQL.AppendLine("      ,No_TipoEvento")
        SQL.AppendLine("      ,No_VersaoLeiaute")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Nsu = @No_Nsu")


        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Overwrites the stored count with the current row count. If CheckSumTabela has no
    ''' 'ProcessoContaGerencial' row, the UPDATE changes nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ProcessoContaGerencial)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'ProcessoContaGerencial'")


        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Returns the current count minus the stored count. Stored 4 with 5 rows now gives 1, 0 means
    ''' no net change, and a missing CheckSumTabela row makes the result NULL. Because only the
    ''' count is compared, an insert followed by a delete also leaves 0.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'ProcessoContaGerencial') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   ProcessoContaGerencial")


        Return SQL.ToString()

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ds_ChaveNfe")
        SQL.AppendLine("      ,Ds_CnpjOuCpf")
        SQL.AppendLine("      ,Ds_Evento")
        SQL.AppendLine("      ,Ds_Protocolo")
        SQL.AppendLine("      ,Hr_Autorizacao")
        SQL.AppendLine("      ,Hr_Evento")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,No_SequenciaEvento")
        SQL.AppendLine("      ,No_TipoEvento")
        SQL.AppendLine("      ,No_VersaoLeiaute")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Nsu = @No_Nsu")


        Return SQL.ToString()

    End Function


End Class
