''' <summary>
''' Builds the SQL text for reading, inserting, updating and deleting rows of CartaoFidelidade, and
''' callers run each string with their own parameters. The single-card key is Cd_CartaoFidelidade
''' alone, and the reads join Pessoa on the loyalty client to add the person's name. Select builders
''' add a condition only for arguments that are non-zero or non-blank; filter parameters drop the
''' underscore used by the insert, update and delete parameters.
''' </summary>
Friend Class CartaoFidelidadeDALSQL

#Region "Select - Identificador"
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim Str As New System.Text.StringBuilder
        Return Str.ToString
    End Function
#End Region

#Region "Select - Multiplos"
    ''' <summary>
    ''' Each non-default argument adds one condition, with WHERE before the first and And before the
    ''' rest; a code of 0 or a blank name means no filter, so calling with no arguments returns
    ''' every card.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdCartaoFidelidade As Int32 = Nothing, Optional CdClienteFidelidade As Int32 = Nothing, _
                                               Optional NmPortador As String = "") As String

        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       CartaoFidelidade.Cd_CartaoFidelidade,")
        Str.AppendLine("       CartaoFidelidade.Cd_ClienteFidelidade,")
        Str.AppendLine("       CartaoFidelidade.Ic_Sincronizado,")
        Str.AppendLine("       CartaoFidelidade.Nm_Portador,")
        Str.AppendLine("       Pessoa.Nm_Pessoa,")
        Str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Str.AppendLine("FROM   CartaoFidelidade")
        ' The left join keeps cards whose client has no Pessoa row; for those, Nm_Pessoa is NULL,
        ' and BINARY_CHECKSUM(*) still covers the Pessoa columns.
        Str.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = CartaoFidelidade.Cd_ClienteFidelidade")
        ' P starts False, and P = Nothing tests for False, which is how the first added condition
        ' is told apart from later ones.
        Dim P As Boolean
        If CdCartaoFidelidade <> Nothing Then
            If P = Nothing Then
                Str.AppendLine("WHERE    ")
                P = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("CartaoFidelidade.Cd_CartaoFidelidade=@CdCartaoFidelidade")
        End If
        If CdClienteFidelidade <> Nothing Then
            If P = Nothing Then
                Str.AppendLine("WHERE    ")
                P = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("CartaoFidelidade.Cd_ClienteFidelidade=@CdClienteFidelidade")
        End If
        ' The name is compared as given against the upper-cased column, so any wildcard and
        ' upper-casing come from the caller's parameter value.
        If NmPortador.Trim <> "" Then
            If P = Nothing Then
                Str.AppendLine("WHERE    ")
                P = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("Upper(CartaoFidelidade.Nm_Portador) Like @NmPortador")
        End If
        Return Str.ToString
    End Function
#End Region

#Region "Select - Unico"
    ''' <summary>
    ''' With a non-zero code this reads one card; with 0 no WHERE is added and every card is
    ''' returned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdCartaoFidelidade As Int32) As String
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       CartaoFidelidade.Cd_CartaoFidelidade,")
        Str.AppendLine("       CartaoFidelidade.Cd_ClienteFidelidade,")
        Str.AppendLine("       CartaoFidelidade.Ic_Sincronizado,")
        Str.AppendLine("       CartaoFidelidade.Nm_Portador,")
        Str.AppendLine("       Pessoa.Nm_Pessoa,")
        Str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Str.AppendLine("FROM   CartaoFidelidade")
        Str.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = CartaoFidelidade.Cd_ClienteFidelidade")
        Dim P As Boolean
        If CdCartaoFidelidade <> Nothing Then
            If P = Nothing Then
                Str.AppendLine("WHERE    ")
                P = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("CartaoFidelidade.Cd_CartaoFidelidade=@CdCartaoFidelidade")
        End If
        Return Str.ToString
    End Function
    ''' <summary>
    ''' Reads CartaoFidelidade alone, without the Pessoa join or checksum, to test whether the code
    ''' is present.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCartaoFidelidade As Int32) As String
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       CartaoFidelidade.Cd_CartaoFidelidade,")
        Str.AppendLine("       CartaoFidelidade.Cd_ClienteFidelidade,")
        Str.AppendLine("       CartaoFidelidade.Ic_Sincronizado,")
        Str.AppendLine("       CartaoFidelidade.Nm_Portador")
        Str.AppendLine("FROM   CartaoFidelidade")
        Dim P As Boolean
        If CdCartaoFidelidade <> Nothing Then
            If P = Nothing Then
                Str.AppendLine("WHERE    ")
                P = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("CartaoFidelidade.Cd_CartaoFidelidade=@CdCartaoFidelidade")
        End If
        Return Str.ToString
    End Function

    ''' <summary>
    ''' Shares the join and condition of _obterSQLSelect so that its No_CheckSum matches the value
    ''' that query returned for an unchanged row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCartaoFidelidade As Int32) As String
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Str.AppendLine("FROM   CartaoFidelidade")
        Str.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = CartaoFidelidade.Cd_ClienteFidelidade")
        Dim P As Boolean
        If CdCartaoFidelidade <> Nothing Then
            If P = Nothing Then
                Str.AppendLine("WHERE    ")
                P = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("CartaoFidelidade.Cd_CartaoFidelidade=@CdCartaoFidelidade")
        End If
        Return Str.ToString
    End Function
#End Region

#Region "Insert"
    Friend Shared Function _consultarSQLInsert() As String
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("INSERT INTO CartaoFidelidade")
        Str.AppendLine("           (Cd_CartaoFidelidade")
        Str.AppendLine("           ,Cd_ClienteFidelidade")
        Str.AppendLine("           ,Ic_Sincronizado")
        Str.AppendLine("           ,Nm_Portador)")
        Str.AppendLine("VALUES")
        Str.AppendLine("           (@Cd_CartaoFidelidade")
        Str.AppendLine("           ,@Cd_ClienteFidelidade")
        Str.AppendLine("           ,@Ic_Sincronizado")
        Str.AppendLine("           ,@Nm_Portador)")
        Return Str.ToString
    End Function
#End Region

#Region "Update"
    ''' <summary>
    ''' The key appears only in WHERE, so the card code itself is never changed by this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("Update CartaoFidelidade")
        Str.AppendLine("SET    Cd_ClienteFidelidade = @Cd_ClienteFidelidade")
        Str.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        Str.AppendLine("      ,Nm_Portador = @Nm_Portador")
        Str.AppendLine("WHERE  Cd_CartaoFidelidade = @Cd_CartaoFidelidade")
        Return Str.ToString
    End Function
#End Region

#Region "Delete"
    ''' <summary>
    ''' Removes one card by its code alone, with no check for rows in other tables that refer to it.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("DELETE ")
        Str.AppendLine("FROM   CartaoFidelidade")
        Str.AppendLine("WHERE  Cd_CartaoFidelidade = @Cd_CartaoFidelidade")
        Return Str.ToString
    End Function
#End Region

End Class
