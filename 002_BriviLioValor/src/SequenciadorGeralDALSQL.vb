''' <summary>
''' Generates the SQL text for the SequenciadorGeral table, whose rows pair an attribute name with a
''' running No_Sequencial counter. The query builders filter by a LIKE pattern over the upper-cased
''' Nm_Atributo, while UPDATE and DELETE match the name exactly. The checksum statements follow the
''' same store-then-validate pattern as the SaqueConBan ones: a per-row BINARY_CHECKSUM in
''' No_CheckSumPAF and a row count in CheckSumTabela.
''' </summary>
Friend Class SequenciadorGeralDALSQL

#Region "_consultarSQLSelectIdentificador"
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim strSQL As New Text.StringBuilder
        Return strSQL.ToString
    End Function
#End Region
#Region "_consultarSQLSelect"
    Friend Shared Function _consultarSQLSelect(Optional ByVal NmAtributo As String = "") As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       SequenciadorGeral.Ic_Sincronizado,")
        strSQL.AppendLine("       SequenciadorGeral.Nm_Atributo,")
        strSQL.AppendLine("       SequenciadorGeral.No_Sequencial,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   SequenciadorGeral")
        Dim QdFiltros As Boolean
        If NmAtributo.Trim <> "" Then
            If Not QdFiltros Then
                strSQL.AppendLine("WHERE    ")
                QdFiltros = True
            Else
                strSQL.AppendLine("         And ")
            End If
            ' The column is upper-cased before LIKE, so an upper-case pattern with wildcards, such
            ' as '%SAQUECONBAN%', matches regardless of how the name is stored.
            strSQL.AppendLine("Upper(SequenciadorGeral.Nm_Atributo) Like @NmAtributo")
        End If
        Return strSQL.ToString
    End Function
#End Region
#Region "_obterSQLSelect"
    ''' <summary>
    ''' Builds the same text as _consultarSQLSelect. Because the filter uses LIKE, a pattern with
    ''' wildcards can return more than one row. A Nothing argument raises a NullReferenceException
    ''' at .Trim, as it does in the other ByRef builders.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef NmAtributo As String) As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       SequenciadorGeral.Ic_Sincronizado,")
        strSQL.AppendLine("       SequenciadorGeral.Nm_Atributo,")
        strSQL.AppendLine("       SequenciadorGeral.No_Sequencial,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   SequenciadorGeral")
        Dim QdFiltros As Boolean
        If NmAtributo.Trim <> "" Then
            If Not QdFiltros Then
                strSQL.AppendLine("WHERE    ")
                QdFiltros = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Upper(SequenciadorGeral.Nm_Atributo) Like @NmAtributo")
        End If
        Return strSQL.ToString
    End Function
#End Region
#Region "_existeSQLSelect"
    ''' <summary>
    ''' Reads the same three columns without a checksum, using the same optional LIKE filter.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef NmAtributo As String) As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       SequenciadorGeral.Nm_Atributo,")
        strSQL.AppendLine("       SequenciadorGeral.Ic_Sincronizado,")
        strSQL.AppendLine("       SequenciadorGeral.No_Sequencial")
        strSQL.AppendLine("FROM   SequenciadorGeral")
        Dim QdFiltros As Boolean
        If NmAtributo.Trim <> "" Then
            If Not QdFiltros Then
                strSQL.AppendLine("WHERE    ")
                QdFiltros = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Upper(SequenciadorGeral.Nm_Atributo) Like @NmAtributo")
        End If
        Return strSQL.ToString
    End Function
#End Region
#Region "_obterNoCheckSumSQLSelect"
    ''' <summary>
    ''' Returns BINARY_CHECKSUM(*) over the counter row for a caller to compare with an earlier
    ''' No_CheckSum read through _obterSQLSelect.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef NmAtributo As String) As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   SequenciadorGeral")
        Dim QdFiltros As Boolean
        If NmAtributo.Trim <> "" Then
            If Not QdFiltros Then
                strSQL.AppendLine("WHERE    ")
                QdFiltros = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Upper(SequenciadorGeral.Nm_Atributo) Like @NmAtributo")
        End If
        Return strSQL.ToString
    End Function
#End Region
#Region "_consultarSQLInsert"
    Friend Shared Function _consultarSQLInsert() As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("INSERT INTO SequenciadorGeral")
        strSQL.AppendLine("           (Ic_Sincronizado")
        strSQL.AppendLine("           ,Nm_Atributo")
        strSQL.AppendLine("           ,No_Sequencial)")
        strSQL.AppendLine("VALUES")
        strSQL.AppendLine("           (@Ic_Sincronizado")
        strSQL.AppendLine("           ,@Nm_Atributo")
        strSQL.AppendLine("           ,@No_Sequencial)")
        Return strSQL.ToString
    End Function
#End Region
#Region "_consultarSQLUpdate"
    ''' <summary>
    ''' Overwrites the counter with a given value rather than incrementing it. The increment in
    ''' SaqueConBanDALSQL._consultarSQLSelectIdentificador also changes No_Sequencial for the
    ''' 'No_SaqueConBan' row.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("Update SequenciadorGeral")
        strSQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        strSQL.AppendLine("      ,No_Sequencial = @No_Sequencial")
        ' Uses exact equality on Nm_Atributo, not the upper-cased LIKE used by the SELECT
        ' builders, so the bound name must match the stored value.
        strSQL.AppendLine("WHERE  Nm_Atributo = @Nm_Atributo")
        Return strSQL.ToString
    End Function
#End Region
#Region "_consultarSQLDelete"
    Friend Shared Function _consultarSQLDelete() As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("DELETE ")
        strSQL.AppendLine("FROM   SequenciadorGeral")
        strSQL.AppendLine("WHERE  Nm_Atributo = @Nm_Atributo")
        Return strSQL.ToString
    End Function
#End Region

#Region "_selectUpDateCheckSumDeRegistroPAFSQL"
    ''' <summary>
    ''' Stores a checksum of the fixed literal plus Ic_Sincronizado and No_Sequencial; the key
    ''' Nm_Atributo is left out. Any statement that changes No_Sequencial leaves this value stale
    ''' until this update runs again for that name.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("Update SequenciadorGeral")
        strSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        strSQL.AppendLine("      ,No_Sequencial)")
        strSQL.AppendLine("WHERE  Nm_Atributo = @Nm_Atributo")
        Return strSQL.ToString
    End Function
#End Region
#Region "_selectUpDateCheckSumDeTabelaPAFSQL"
    ''' <summary>
    ''' Stores the row count under the name 'SequenciadorGeral'. Nothing changes if that
    ''' CheckSumTabela row does not already exist.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("UPDATE CheckSumTabela")
        strSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM SequenciadorGeral)")
        strSQL.AppendLine("WHERE  Nm_Tabela = 'SequenciadorGeral'")
        Return strSQL.ToString
    End Function
#End Region
#Region "_selectValidarCheckSumDeTabelaPAFSQL"
    ''' <summary>
    ''' Returns the live count minus the stored count, so 0 means they match. The result is NULL
    ''' when CheckSumTabela has no 'SequenciadorGeral' row.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        strSQL.AppendLine("                             FROM   CheckSumTabela")
        strSQL.AppendLine("                            WHERE  Nm_Tabela = 'SequenciadorGeral') As Qt_DiferencaCheckSum")
        strSQL.AppendLine("FROM   SequenciadorGeral")

        Return strSQL.ToString
    End Function
#End Region
#Region "_selectValidarCheckSumDeRegistroPAFSQL"
    ''' <summary>
    ''' Recomputes the checksum from the same literal and columns as
    ''' _selectUpDateCheckSumDeRegistroPAFSQL and subtracts it from the stored value. A result of 0
    ''' means the row has not changed since it was last recorded.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        strSQL.AppendLine("      ,No_Sequencial)")
        strSQL.AppendLine("FROM   SequenciadorGeral")
        strSQL.AppendLine("WHERE  Nm_Atributo = @Nm_Atributo")
        Return strSQL.ToString
    End Function
#End Region

End Class
