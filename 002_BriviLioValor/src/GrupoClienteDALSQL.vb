''' <summary>
''' Builds SQL Server command text for the GrupoCliente table, keyed by the Integer Cd_GrupoCliente.
''' Besides the select, insert, update, delete and checksum statements, it produces a batch that
''' reads the next identifier from SequenciadorGeral and then advances that counter. Every method is
''' Shared and returns only a string; the caller binds the parameters and runs it. The select
''' builders add a predicate only for a non-zero code or a non-blank name.
''' </summary>
Friend Class GrupoClienteDALSQL
    ''' <summary>
    ''' Retorna o select da funcao: ConsultarIdentificador
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New System.Text.StringBuilder

        ' The new identifier is the sequence number followed by Parametro.No_BD as text, converted
        ' back to an integer. For example, sequence 15 and No_BD 3 give '153', which becomes 153.
        ' Because of the cross join, one row is returned for each Parametro row. A concatenation
        ' beyond the integer range fails the conversion.
        SQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        SQL.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_GrupoCliente'")

        ' This runs after the select in the same batch, so the select returns the value from
        ' before the increment. The next call then gets the following number.
        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_GrupoCliente'")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: Consultar
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdGrupoCliente As Integer = Nothing,
                                               Optional NmGrupoCliente As String = "") As String

        ' Same Filtrar pattern as the other builders: the first active filter emits WHERE and any
        ' later one emits And.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       GrupoCliente.Cd_GrupoCliente,")
        SQL.AppendLine("       GrupoCliente.Ic_Sincronizado,")
        SQL.AppendLine("       GrupoCliente.Nm_GrupoCliente,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   GrupoCliente")

        ' Filtros
        Dim Filtrar As Boolean

        If CdGrupoCliente <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoCliente.Cd_GrupoCliente=@CdGrupoCliente")
        End If

        ' The name is trimmed before the test, so a blank or whitespace-only name adds no filter.
        ' A code of 0 likewise adds none.
        If NmGrupoCliente.Trim() <> "" Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' The column is upper-cased before Like, so a pattern bound in upper case matches
            ' regardless of how the name is stored. Any wildcards must be in the bound value.
            SQL.AppendLine("Upper(GrupoCliente.Nm_GrupoCliente) Like @NmGrupoCliente")
        End If

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: Obter
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdGrupoCliente As Integer) As String

        ' Filters only on the key. With code 0, no WHERE is added and every row is returned.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       GrupoCliente.Cd_GrupoCliente,")
        SQL.AppendLine("       GrupoCliente.Ic_Sincronizado,")
        SQL.AppendLine("       GrupoCliente.Nm_GrupoCliente,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   GrupoCliente")

        ' Filtros
        Dim Filtrar As Boolean

        If CdGrupoCliente <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoCliente.Cd_GrupoCliente=@CdGrupoCliente")
        End If
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: Existem
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdGrupoCliente As Integer) As String

        ' Selects the stored columns without the checksum. The key rule is the same as in Obter.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       GrupoCliente.Cd_GrupoCliente,")
        SQL.AppendLine("       GrupoCliente.Ic_Sincronizado,")
        SQL.AppendLine("       GrupoCliente.Nm_GrupoCliente")
        SQL.AppendLine("FROM   GrupoCliente")

        ' Filtros
        Dim Filtrar As Boolean

        If CdGrupoCliente <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoCliente.Cd_GrupoCliente=@CdGrupoCliente")
        End If
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: ObterNoCheckSum
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdGrupoCliente As Integer) As String

        ' Uses the same FROM as Obter, so this checksum can be compared with the No_CheckSum that
        ' Obter read for the same row.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   GrupoCliente")

        ' Filtros
        Dim Filtrar As Boolean

        If CdGrupoCliente <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoCliente.Cd_GrupoCliente=@CdGrupoCliente")
        End If

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: Incluir
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        ' The key is supplied by the caller, for example the value from the identifier batch
        ' above. All three parameters must be bound.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("INSERT INTO GrupoCliente")
        SQL.AppendLine("           (Cd_GrupoCliente")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Nm_GrupoCliente)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_GrupoCliente")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Nm_GrupoCliente)")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: Alterar
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Rewrites both non-key columns of the row chosen by @Cd_GrupoCliente.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update GrupoCliente")
        SQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_GrupoCliente = @Nm_GrupoCliente")
        SQL.AppendLine("WHERE  Cd_GrupoCliente = @Cd_GrupoCliente")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: Excluir
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        ' Deletes the row matching the key. A code that matches no row deletes nothing.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   GrupoCliente")
        SQL.AppendLine("WHERE  Cd_GrupoCliente = @Cd_GrupoCliente")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: AtualizarCheckSumDeRegistroPAF
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update GrupoCliente")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'" &
                       "Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_GrupoCliente")
        SQL.AppendLine("WHERE  Cd_GrupoCliente = @Cd_GrupoCliente")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: AtualizarCheckSumDeTabelaPAF
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        ' Stores the current row count as this table's value. If there is no CheckSumTabela row
        ' named GrupoCliente, nothing is updated.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM GrupoCliente)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'GrupoCliente'")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: ValidarCheckSumDeTabelaPAF
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        ' Returns the row count minus the stored count. For example, 8 rows against a stored 8
        ' gives 0, and it is NULL when no stored row exists.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'GrupoCliente') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   GrupoCliente")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: ValidarCheckSumDeRegistroPAF
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'" &
                       "Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_GrupoCliente")
        SQL.AppendLine("WHERE  Cd_GrupoCliente = @Cd_GrupoCliente")
        Return SQL.ToString
    End Function
End Class
