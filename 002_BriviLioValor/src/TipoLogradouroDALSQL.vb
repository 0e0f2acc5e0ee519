' Builds SQL Server statement strings for the TipoLogradouro table: reads filtered by code or
' name, insert, update and delete by Cd_TipoLogradouro, and PAF texts that stamp and verify a
' per-row checksum and a row count kept in CheckSumTabela. The functions share no state; each
' returns fresh text whose @ parameters the caller binds before running it. Each stamping text
' must follow the writes it covers for the matching validating text to return zero.
Option Explicit On
Option Strict On
Friend Class TipoLogradouroDALSQL
#Region "Variavel"
#End Region

#Region "Construtor"
#End Region

#Region "Metodos"

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim CSQL As New System.Text.StringBuilder
        Return CSQL.ToString
    End Function
    ''' <summary>
    ''' Either filter can be left out: a code of 0 (Integer Nothing) or an empty name skips its
    ''' condition. A name passed as Nothing also counts as empty, because Visual Basic compares a
    ''' Nothing string as equal to "".
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdTipoLogradouro As Integer = Nothing, Optional ByVal NmTipoLogradouro As String = "") As String
        Dim CSQL As New System.Text.StringBuilder
        Dim ClausulaWhere As Boolean

        CSQL.AppendLine("SELECT ")
        CSQL.AppendLine("       TipoLogradouro.Cd_TipoLogradouro,")
        CSQL.AppendLine("       TipoLogradouro.Ds_AbreviadoTipoLogradouro,")
        CSQL.AppendLine("       TipoLogradouro.Ic_Sincronizado,")
        CSQL.AppendLine("       TipoLogradouro.Nm_TipoLogradouro,")
        CSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        CSQL.AppendLine("FROM   TipoLogradouro")


        'Verifica se está pesquisando por Cd_TipoLogradouro, somente captura os selecionados.
        If CdTipoLogradouro <> Nothing Then
            If Not ClausulaWhere Then
                CSQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                CSQL.AppendLine("         And ")
            End If
            CSQL.AppendLine("TipoLogradouro.Cd_TipoLogradouro=@CdTipoLogradouro")
        End If

        'Verifica se está pesquisando por NmTipoLogradouro, somente captura os selecionados.
        If NmTipoLogradouro <> String.Empty Then
            ' ClausulaWhere records whether the code filter already opened WHERE, so the name
            ' filter joins with And. Code 7 with a name gives "WHERE
            ' ...Cd_TipoLogradouro=@CdTipoLogradouro And ...Nm_TipoLogradouro=@NmTipoLogradouro",
            ' while a name alone gives WHERE followed by just the name test.
            If Not ClausulaWhere Then
                CSQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                CSQL.AppendLine("         And ")
            End If
            ' The name is compared with =, not LIKE, so only exact matches under the column's
            ' collation are returned.
            CSQL.AppendLine("TipoLogradouro.Nm_TipoLogradouro=@NmTipoLogradouro")
        End If

        Return CSQL.ToString
    End Function
    Friend Shared Function _obterSQLSelect(ByRef CdTipoLogradouro As Integer) As String
        Dim CSQL As New System.Text.StringBuilder
        Dim ClausulaWhere As Boolean

        CSQL.AppendLine("SELECT ")
        CSQL.AppendLine("       TipoLogradouro.Cd_TipoLogradouro,")
        CSQL.AppendLine("       TipoLogradouro.Ds_AbreviadoTipoLogradouro,")
        CSQL.AppendLine("       TipoLogradouro.Ic_Sincronizado,")
        CSQL.AppendLine("       TipoLogradouro.Nm_TipoLogradouro,")
        CSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        CSQL.AppendLine("FROM   TipoLogradouro")


        'Verifica se está pesquisando por Cd_TipoLogradouro, somente captura os selecionados.
        If CdTipoLogradouro <> Nothing Then
            If Not ClausulaWhere Then
                CSQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                CSQL.AppendLine("         And ")
            End If
            CSQL.AppendLine("TipoLogradouro.Cd_TipoLogradouro=@CdTipoLogradouro")
        End If

        Return CSQL.ToString
    End Function
    ''' <summary>
    ''' Omits the checksum column, so the result serves to test whether the key exists; a code of 0
    ''' removes the filter and matches any row.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdTipoLogradouro As Integer) As String
        Dim CSQL As New System.Text.StringBuilder
        Dim ClausulaWhere As Boolean

        CSQL.AppendLine("SELECT ")
        CSQL.AppendLine("       TipoLogradouro.Cd_TipoLogradouro,")
        CSQL.AppendLine("       TipoLogradouro.Ds_AbreviadoTipoLogradouro,")
        CSQL.AppendLine("       TipoLogradouro.Ic_Sincronizado,")
        CSQL.AppendLine("       TipoLogradouro.Nm_TipoLogradouro")
        CSQL.AppendLine("FROM   TipoLogradouro")


        'Verifica se está pesquisando por Cd_TipoLogradouro, somente captura os selecionados.
        If CdTipoLogradouro <> Nothing Then
            If Not ClausulaWhere Then
                CSQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                CSQL.AppendLine("         And ")
            End If
            CSQL.AppendLine("TipoLogradouro.Cd_TipoLogradouro=@CdTipoLogradouro")
        End If

        Return CSQL.ToString
    End Function
    ''' <summary>
    ''' Returns only the whole-row BINARY_CHECKSUM(*), which takes in every column, including
    ''' No_CheckSumPAF.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdTipoLogradouro As Integer) As String
        Dim CSQL As New System.Text.StringBuilder
        Dim ClausulaWhere As Boolean

        CSQL.AppendLine("SELECT ")
        CSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        CSQL.AppendLine("FROM   TipoLogradouro")

        'Verifica se está pesquisando por Cd_TipoLogradouro, somente captura os selecionados.
        If CdTipoLogradouro <> Nothing Then
            If Not ClausulaWhere Then
                CSQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                CSQL.AppendLine("         And ")
            End If
            CSQL.AppendLine("TipoLogradouro.Cd_TipoLogradouro=@CdTipoLogradouro")
        End If

        Return CSQL.ToString
    End Function
    Friend Shared Function _consultarSQLInsert() As String
        Dim CSQL As New System.Text.StringBuilder

        CSQL.AppendLine("INSERT INTO TipoLogradouro")
        CSQL.AppendLine("           (Cd_TipoLogradouro")
        CSQL.AppendLine("           ,Ds_AbreviadoTipoLogradouro")
        CSQL.AppendLine("           ,Ic_Sincronizado")
        CSQL.AppendLine("           ,Nm_TipoLogradouro)")
        CSQL.AppendLine("VALUES")
        CSQL.AppendLine("           (@Cd_TipoLogradouro")
        CSQL.AppendLine("           ,@Ds_AbreviadoTipoLogradouro")
        CSQL.AppendLine("           ,@Ic_Sincronizado")
        CSQL.AppendLine("           ,@Nm_TipoLogradouro)")
        Return CSQL.ToString

    End Function
    ''' <summary>
    ''' Cd_TipoLogradouro is absent from SET, so this text cannot change a row's code; an unknown
    ''' code updates zero rows.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim CSQL As New System.Text.StringBuilder
        CSQL.AppendLine("Update TipoLogradouro")
        CSQL.AppendLine("SET    Ds_AbreviadoTipoLogradouro = @Ds_AbreviadoTipoLogradouro")
        CSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        CSQL.AppendLine("      ,Nm_TipoLogradouro = @Nm_TipoLogradouro")
        CSQL.AppendLine("WHERE  Cd_TipoLogradouro = @Cd_TipoLogradouro")

        Return CSQL.ToString
    End Function
    Friend Shared Function _consultarSQLDelete() As String
        Dim CSQL As New System.Text.StringBuilder
        CSQL.AppendLine("DELETE ")
        CSQL.AppendLine("FROM   TipoLogradouro")
        CSQL.AppendLine("WHERE  Cd_TipoLogradouro = @Cd_TipoLogradouro")
        Return CSQL.ToString
    End Function
    ''' <summary>
    ''' Stamps No_CheckSumPAF with the BINARY_CHECKSUM of a fixed literal and the three data
    ''' columns, leaving the key out; it must run after each insert or update of the row for the
    ''' record check to return 0.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim CSQL As New System.Text.StringBuilder
        CSQL.AppendLine("Update TipoLogradouro")
        CSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_AbreviadoTipoLogradouro")
        CSQL.AppendLine("      ,Ic_Sincronizado")
        CSQL.AppendLine("      ,Nm_TipoLogradouro)")
        CSQL.AppendLine("WHERE  Cd_TipoLogradouro = @Cd_TipoLogradouro")
        Return CSQL.ToString
    End Function
    ''' <summary>
    ''' Stores the table's current row count, not a hash, in CheckSumTabela; nothing changes if that
    ''' table has no TipoLogradouro row.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim CSQL As New System.Text.StringBuilder()
        CSQL.AppendLine("UPDATE CheckSumTabela")
        CSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TipoLogradouro)")
        CSQL.AppendLine("WHERE  Nm_Tabela = 'TipoLogradouro'")
        Return CSQL.ToString
    End Function
    ''' <summary>
    ''' Returns the live count minus the stored count: 30 rows against a stored 30 gives 0, and one
    ''' row inserted without restamping gives 1.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim CSQL As New System.Text.StringBuilder()
        CSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        CSQL.AppendLine("                             FROM   CheckSumTabela")
        CSQL.AppendLine("                            WHERE  Nm_Tabela = 'TipoLogradouro') As Qt_DiferencaCheckSum")
        CSQL.AppendLine("FROM   TipoLogradouro")
        Return CSQL.ToString
    End Function
    ''' <summary>
    ''' Subtracts a fresh checksum over the same literal and columns, in the same order, from the
    ''' stored one. Any edit of those columns after stamping gives a nonzero result, and an unknown
    ''' key returns no row.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim CSQL As New System.Text.StringBuilder
        CSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ds_AbreviadoTipoLogradouro")
        CSQL.AppendLine("      ,Ic_Sincronizado")
        CSQL.AppendLine("      ,Nm_TipoLogradouro)")
        CSQL.AppendLine("FROM   TipoLogradouro")
        CSQL.AppendLine("WHERE  Cd_TipoLogradouro = @Cd_TipoLogradouro")
        Return CSQL.ToString
    End Function
#End Region
End Class
