''' <summary>
''' Builds SQL Server command text for the GrauInstrucao table, which has the single Byte key
''' Cd_GrauInstrucao. Every method is Shared and returns only a string; the caller binds the
''' parameters and runs it. The select builders add the key filter only when the code is non-zero.
''' Insert, update, delete and the checksum statements use fixed text with underscored parameter
''' names. The PAF checksum methods pair a store with a validation that returns zero when nothing
''' has changed.
''' </summary>
Friend Class GrauInstrucaoDALSQL
    ''' <summary>
    ''' Retorna o select da funcao: ConsultarIdentificador
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New System.Text.StringBuilder

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: Consultar
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdGrauInstrucao As Byte = Nothing) As String

        ' The listing, the Obter query and the checksum query differ only in their select list;
        ' each adds a key filter when CdGrauInstrucao is set.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       GrauInstrucao.Cd_GrauInstrucao,")
        SQL.AppendLine("       GrauInstrucao.Ic_Sincronizado,")
        SQL.AppendLine("       GrauInstrucao.Nm_GrauInstrucao,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   GrauInstrucao")

        ' Filtros
        Dim Filtrar As Boolean

        ' A Byte compared with Nothing is compared with 0, so code 0 adds no WHERE and returns
        ' every row. Any code from 1 to 255 adds "WHERE
        ' GrauInstrucao.Cd_GrauInstrucao=@CdGrauInstrucao".
        If CdGrauInstrucao <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrauInstrucao.Cd_GrauInstrucao=@CdGrauInstrucao")
        End If

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: Obter
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdGrauInstrucao As Byte) As String

        ' The ByRef argument is only read to decide on the filter. Its value reaches the query
        ' through the parameter the caller binds.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       GrauInstrucao.Cd_GrauInstrucao,")
        SQL.AppendLine("       GrauInstrucao.Ic_Sincronizado,")
        SQL.AppendLine("       GrauInstrucao.Nm_GrauInstrucao,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   GrauInstrucao")

        ' Filtros
        Dim Filtrar As Boolean

        If CdGrauInstrucao <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrauInstrucao.Cd_GrauInstrucao=@CdGrauInstrucao")
        End If
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: Existem
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdGrauInstrucao As Byte) As String

        ' Omits the checksum column and selects only the stored columns. The filter rule is the
        ' same as in the other selects.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       GrauInstrucao.Cd_GrauInstrucao,")
        SQL.AppendLine("       GrauInstrucao.Ic_Sincronizado,")
        SQL.AppendLine("       GrauInstrucao.Nm_GrauInstrucao")
        SQL.AppendLine("FROM   GrauInstrucao")

        ' Filtros
        Dim Filtrar As Boolean

        If CdGrauInstrucao <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrauInstrucao.Cd_GrauInstrucao=@CdGrauInstrucao")
        End If
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: ObterNoCheckSum
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdGrauInstrucao As Byte) As String

        ' Uses the same FROM as Obter, so the checksum matches the No_CheckSum that Obter returns
        ' for the same row, and the two can be compared.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   GrauInstrucao")

        ' Filtros
        Dim Filtrar As Boolean

        If CdGrauInstrucao <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrauInstrucao.Cd_GrauInstrucao=@CdGrauInstrucao")
        End If

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: Incluir
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        ' All three underscored parameters must be bound. The key is supplied by the caller.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("INSERT INTO GrauInstrucao")
        SQL.AppendLine("           (Cd_GrauInstrucao")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Nm_GrauInstrucao)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_GrauInstrucao")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Nm_GrauInstrucao)")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: Alterar
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Rewrites both non-key columns of the row chosen by @Cd_GrauInstrucao.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update GrauInstrucao")
        SQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_GrauInstrucao = @Nm_GrauInstrucao")
        SQL.AppendLine("WHERE  Cd_GrauInstrucao = @Cd_GrauInstrucao")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: Excluir
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   GrauInstrucao")
        SQL.AppendLine("WHERE  Cd_GrauInstrucao = @Cd_GrauInstrucao")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: AtualizarCheckSumDeRegistroPAF
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        ' Stores a checksum over a fixed literal, Ic_Sincronizado and Nm_GrauInstrucao for one
        ' row. Changing either column without running this again makes the matching validation
        ' non-zero.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update GrauInstrucao")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'," &
                       "Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_GrauInstrucao)")
        SQL.AppendLine("WHERE  Cd_GrauInstrucao = @Cd_GrauInstrucao")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: AtualizarCheckSumDeTabelaPAF
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        ' Stores the current row count as the table's value. If there is no CheckSumTabela row
        ' named GrauInstrucao, nothing is updated.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM GrauInstrucao)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'GrauInstrucao'")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: ValidarCheckSumDeTabelaPAF
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        ' Returns the row count minus the stored count, so 0 means the count is unchanged. It is
        ' NULL when no stored row exists.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'GrauInstrucao') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   GrauInstrucao")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: ValidarCheckSumDeRegistroPAF
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        ' Returns the stored value minus a fresh checksum over the same literal and columns. The
        ' result is 0 when the row's Ic_Sincronizado and Nm_GrauInstrucao are unchanged.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'," &
                       "Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_GrauInstrucao)")
        SQL.AppendLine("FROM   GrauInstrucao")
        SQL.AppendLine("WHERE  Cd_GrauInstrucao = @Cd_GrauInstrucao")
        Return SQL.ToString
    End Function
End Class
