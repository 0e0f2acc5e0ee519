Imports System.Text

'Class<RegistroExcluidoDALSQL>
Friend Class RegistroExcluidoDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim _sql As New StringBuilder
        Return _sql.ToString
    End Function

    ''' <summary>
    ''' There is no filter, so this returns every entry of the deleted-record log with its row
    ''' checksum.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect() As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       RegistroExcluido.Ds_Cd,")
        _sql.AppendLine("       RegistroExcluido.Dt_ExclusaoRegistro,")
        _sql.AppendLine("       RegistroExcluido.Nm_Tabela,")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   RegistroExcluido")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Funcao interna que gera o script SQL do Select que tera a consulta em cima do objeto RegistroExcluido
    ''' </summary>
    ''' <returns>Retorna o String do SQL para consulta</returns>
    ''' <remarks></remarks>
    Friend Shared Function _obterSQLSelect() As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       RegistroExcluido.Ds_Cd,")
        _sql.AppendLine("       RegistroExcluido.Dt_ExclusaoRegistro,")
        _sql.AppendLine("       RegistroExcluido.Nm_Tabela,")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   RegistroExcluido")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Nm_Tabela comes first here, unlike the other selects of this table, and no checksum column
    ''' is returned.
    ''' </summary>
    Friend Shared Function _existeSQLSelect() As String

        Dim _sql As New StringBuilder
        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       RegistroExcluido.Nm_Tabela,")
        _sql.AppendLine("       RegistroExcluido.Ds_Cd,")
        _sql.AppendLine("       RegistroExcluido.Dt_ExclusaoRegistro")
        _sql.AppendLine("FROM   RegistroExcluido")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Funcao interna que gera o script SQL do Select que tera a consulta em cima do objeto RegistroExcluido
    ''' </summary>
    ''' <returns>Retorna o String do SQL para consulta</returns>
    ''' <remarks></remarks>
    Friend Shared Function _obterNoCheckSumSQLSelect() As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   RegistroExcluido")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Only these three columns are written for each log entry.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("INSERT INTO RegistroExcluido")
        _sql.AppendLine("           (Ds_Cd")
        _sql.AppendLine("           ,Dt_ExclusaoRegistro")
        _sql.AppendLine("           ,Nm_Tabela)")
        _sql.AppendLine("VALUES")
        _sql.AppendLine("           (@Ds_Cd")
        _sql.AppendLine("           ,@Dt_ExclusaoRegistro")
        _sql.AppendLine("           ,@Nm_Tabela)")

        Return _sql.ToString

    End Function

    Friend Shared Function _consultarSQLUpdate() As String

        Dim _sql As New StringBuilder
        _sql.AppendLine("Update RegistroExcluido")
        _sql.AppendLine("SET    Ds_Cd = @Ds_Cd")
        _sql.AppendLine("      ,Dt_ExclusaoRegistro = @Dt_ExclusaoRegistro")
        _sql.AppendLine("      ,Nm_Tabela = @Nm_Tabela")

        Return _sql.ToString

    End Function

    Friend Shared Function _consultarSQLDelete() As String

        Dim _sql As New StringBuilder
        _sql.AppendLine("DELETE ")
        _sql.AppendLine("FROM   RegistroExcluido")

        Return _sql.ToString

    End Function

#Region " CheckSum "

#Region " UpDate On "

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("Update RegistroExcluido")
        _sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ds_Cd")
        _sql.AppendLine("      ,Dt_ExclusaoRegistro")
        _sql.AppendLine("      ,Nm_Tabela")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' The table-level value is the row count of the log: with 45 entries, No_CheckSum becomes 45.
    ''' Nothing is updated if no 'RegistroExcluido' row exists.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("UPDATE CheckSumTabela")
        _sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM RegistroExcluido)")
        _sql.AppendLine("WHERE  Nm_Tabela = 'RegistroExcluido'")

        Return _sql.ToString

    End Function

#End Region

    ''' <summary>
    ''' Montar e Retornar o comando SQL que trara a Diferença do Valor de CheckSum gravado para validar com o que esta gravado hoje 
    ''' </summary>
    ''' <returns>Retorna o String do SQL</returns>
    ''' <remarks></remarks>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        ' Unlike the stock and printer versions there is no ABS here. 45 entries against a stored
        ' 47 gives -2, and 0 means they agree. The result is NULL when no 'RegistroExcluido' row
        ' exists.
        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        _sql.AppendLine("                             FROM   CheckSumTabela")
        _sql.AppendLine("                            WHERE  Nm_Tabela = 'RegistroExcluido') As Qt_DiferencaCheckSum")
        _sql.AppendLine("FROM RegistroExcluido")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Montar e Retornar o comando SQL que trara a Diferença do Valor de CheckSum gravado para validar com o que esta gravado hoje 
    ''' </summary>
    ''' <returns>Retorna o String do SQL</returns>
    ''' <remarks></remarks>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ds_Cd")
        _sql.AppendLine("      ,Dt_ExclusaoRegistro")
        _sql.AppendLine("      ,Nm_Tabela")

        Return _sql.ToString

    End Function

#End Region

End Class
