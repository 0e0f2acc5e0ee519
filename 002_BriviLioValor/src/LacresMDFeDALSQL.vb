Friend Class LacresMDFeDALSQL

#Region "SQL's"


#Region "Ds_LacreMDFeidentificador"

  Friend Shared Function _consultarSQLSelectIdentificador() As String

    Dim SQL As New Text.StringBuilder

    Return SQL.ToString

  End Function

#End Region

  ''' <summary>
  ''' DsLacreMDFe must not be Nothing, because Trim is called on it; a string of only spaces counts
  ''' as empty and adds no condition. Zero for CdPessoaUsuaria or NoMDFe likewise means no filter.
  ''' </summary>
  Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = Nothing _
                                             , Optional ByVal DsLacreMDFe As String = "" _
                                             , Optional ByVal NoMDFe As Integer = Nothing _
                                             ) As String

    Dim SQL As New Text.StringBuilder

    SQL.AppendLine("SELECT ")
    SQL.AppendLine("       LacresMDFe.Cd_PessoaUsuaria,")
    SQL.AppendLine("       LacresMDFe.Ds_LacreMDFe,")
    SQL.AppendLine("       LacresMDFe.Ic_Sincronizado,")
    SQL.AppendLine("       LacresMDFe.No_MDFe,")
    SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    SQL.AppendLine("FROM   LacresMDFe")

    Dim EhPrimeiro As Boolean

    If CdPessoaUsuaria <> Nothing Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("LacresMDFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If DsLacreMDFe.Trim <> "" Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
' Only the column is upper-cased, so the bound @DsLacreMDFe must already be upper-case to match,
' and any % or _ wildcards come from the bound value: binding '%ABC%' finds descriptions
' containing abc in any case.
SQL.AppendLine("Upper(LacresMDFe.Ds_LacreMDFe) Like @DsLacreMDFe")
    End If

    If NoMDFe <> Nothing Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("LacresMDFe.No_MDFe=@NoMDFe")
    End If


    Return SQL.ToString

  End Function

  ''' <summary>
  ''' Same text as _consultarSQLSelect; the ByRef arguments are only read to decide which conditions
  ''' appear, and the description is still matched with Like rather than equality.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DsLacreMDFe As String, ByRef NoMDFe As Integer) As String

    Dim SQL As New Text.StringBuilder

    SQL.AppendLine("SELECT ")
    SQL.AppendLine("       LacresMDFe.Cd_PessoaUsuaria,")
    SQL.AppendLine("       LacresMDFe.Ds_LacreMDFe,")
    SQL.AppendLine("       LacresMDFe.Ic_Sincronizado,")
    SQL.AppendLine("       LacresMDFe.No_MDFe,")
    SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    SQL.AppendLine("FROM   LacresMDFe")

    Dim EhPrimeiro As Boolean

    If CdPessoaUsuaria <> Nothing Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("LacresMDFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If DsLacreMDFe.Trim <> "" Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("Upper(LacresMDFe.Ds_LacreMDFe) Like @DsLacreMDFe")
    End If

    If NoMDFe <> Nothing Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("LacresMDFe.No_MDFe=@NoMDFe")
    End If


    Return SQL.ToString

  End Function

  ''' <summary>
  ''' Omits No_CheckSum; because the description is matched with Like, a pattern value can make this
  ''' report rows other than one exact description.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DsLacreMDFe As String, ByRef NoMDFe As Integer) As String

    Dim SQL As New Text.StringBuilder

    SQL.AppendLine("SELECT ")
    SQL.AppendLine("       LacresMDFe.Cd_PessoaUsuaria,")
    SQL.AppendLine("       LacresMDFe.Ds_LacreMDFe,")
    SQL.AppendLine("       LacresMDFe.Ic_Sincronizado,")
    SQL.AppendLine("       LacresMDFe.No_MDFe")
    SQL.AppendLine("FROM   LacresMDFe")

    Dim EhPrimeiro As Boolean

    If CdPessoaUsuaria <> Nothing Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("LacresMDFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If DsLacreMDFe.Trim <> "" Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("Upper(LacresMDFe.Ds_LacreMDFe) Like @DsLacreMDFe")
    End If

    If NoMDFe <> Nothing Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("LacresMDFe.No_MDFe=@NoMDFe")
    End If


    Return SQL.ToString

  End Function

  ''' <summary>
  ''' Returns only BINARY_CHECKSUM(*) over all columns of each matching row, for comparison with a
  ''' No_CheckSum read earlier to detect a change.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DsLacreMDFe As String, ByRef NoMDFe As Integer) As String

    Dim SQL As New Text.StringBuilder

    SQL.AppendLine("SELECT ")
    SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    SQL.AppendLine("FROM   LacresMDFe")

    Dim EhPrimeiro As Boolean

    If CdPessoaUsuaria <> Nothing Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("LacresMDFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If DsLacreMDFe.Trim <> "" Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("Upper(LacresMDFe.Ds_LacreMDFe) Like @DsLacreMDFe")
    End If

    If NoMDFe <> Nothing Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("LacresMDFe.No_MDFe=@NoMDFe")
    End If


    Return SQL.ToString

  End Function

#Region "Insert"

  Friend Shared Function _consultarSQLInsert() As String

    Dim SQL As New Text.StringBuilder

    SQL.AppendLine("INSERT INTO LacresMDFe")
    SQL.AppendLine("           (Cd_PessoaUsuaria")
    SQL.AppendLine("           ,Ds_LacreMDFe")
    SQL.AppendLine("           ,Ic_Sincronizado")
    SQL.AppendLine("           ,No_MDFe)")
    SQL.AppendLine("VALUES")
    SQL.AppendLine("           (@Cd_PessoaUsuaria")
    SQL.AppendLine("           ,@Ds_LacreMDFe")
    SQL.AppendLine("           ,@Ic_Sincronizado")
    SQL.AppendLine("           ,@No_MDFe)")

    Return SQL.ToString

  End Function

#End Region

#Region "Update"

  ''' <summary>
  ''' Only Ic_Sincronizado can change; the three key columns are matched exactly, so altering a
  ''' description or MDFe number means deleting and inserting the row.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String

    Dim SQL As New Text.StringBuilder

    SQL.AppendLine("Update LacresMDFe")
    SQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
    SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    SQL.AppendLine("       And Ds_LacreMDFe = @Ds_LacreMDFe")
    SQL.AppendLine("       And No_MDFe = @No_MDFe")

    Return SQL.ToString

  End Function

#End Region

#Region "Delete"

  ''' <summary>
  ''' Deletes only rows equal on all three key columns; unlike the select filters, Ds_LacreMDFe is
  ''' compared with =, so a wildcard in the bound value is not expanded.
  ''' </summary>
  Friend Shared Function _consultarSQLDelete() As String

    Dim SQL As New Text.StringBuilder

    SQL.AppendLine("DELETE ")
    SQL.AppendLine("FROM   LacresMDFe")
    SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    SQL.AppendLine("       And Ds_LacreMDFe = @Ds_LacreMDFe")
    SQL.AppendLine("       And No_MDFe = @No_MDFe")

    Return SQL.ToString

  End Function

#End Region

#End Region

End Class
