''' <summary>
''' Builds the SQL text for reading, writing and integrity-checking rows of the UF table, with each
''' method returning a string for the caller to bind and execute. Rows are keyed by Cd_UF alone,
''' which the by-key reads, the writes and the record-checksum statements all filter on;
''' _consultarSQLSelect also accepts code and text filters. The record checksum in No_CheckSumPAF
''' covers every non-key column plus a fixed literal, and CheckSumTabela holds the row count. The
''' record check returns stored minus recomputed, the table check returns current count minus
''' stored, and 0 means unchanged.
''' </summary>
Friend Class UFDALSQL

#Region "Consultar"

  Friend Shared Function _consultarSQLSelectIdentificador() As String

    Dim colunas As New System.Text.StringBuilder
    Return colunas.ToString

  End Function

  Friend Shared Function _consultarSQLSelect(Optional ByVal CdUF As Integer = 0, Optional ByVal CdUfIBGE As Integer = 0, Optional ByVal DsSiglaUF As String = "", Optional ByVal NmUF As String = "") As String

    Dim colunas As New System.Text.StringBuilder
    Dim possuiWhere As Boolean

    colunas.AppendLine("SELECT ")
    colunas.AppendLine("       UF.Cd_UF,")
    colunas.AppendLine("       UF.Cd_UfIBGE,")
    colunas.AppendLine("       UF.Ds_PerfilPAF,")
    colunas.AppendLine("       UF.Ds_SiglaUF,")
    colunas.AppendLine("       UF.Ic_Sincronizado,")
    colunas.AppendLine("       UF.Nm_UF,")
    colunas.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    colunas.AppendLine("FROM   UF")

    If CdUF <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("UF.Cd_UF=@CdUF")
    End If

    If CdUfIBGE <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("UF.Cd_UfIBGE=@CdUfIBGE")
    End If

    If DsSiglaUF.Trim <> "" Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      ' Both text filters upper-case only the column, so the caller supplies an upper-case pattern
      ' with wildcards to match regardless of stored case.
      colunas.AppendLine("Upper(UF.Ds_SiglaUF) Like @DsSiglaUF")
    End If

    If NmUF.Trim <> "" Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("Upper(UF.Nm_UF) Like @NmUF")
    End If

    Return colunas.ToString

  End Function

  ''' <summary>
  ''' Takes only Cd_UF. When it is 0, the WHERE is omitted and all rows return, so the query narrows
  ''' to one code only when a non-zero code is given.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdUF As Integer) As String

    Dim colunas As New System.Text.StringBuilder
    Dim possuiWhere As Boolean

    colunas.AppendLine("SELECT ")
    colunas.AppendLine("       UF.Cd_UF,")
    colunas.AppendLine("       UF.Cd_UfIBGE,")
    colunas.AppendLine("       UF.Ds_PerfilPAF,")
    colunas.AppendLine("       UF.Ds_SiglaUF,")
    colunas.AppendLine("       UF.Ic_Sincronizado,")
    colunas.AppendLine("       UF.Nm_UF,")
    colunas.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    colunas.AppendLine("FROM   UF")

    If CdUF <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("UF.Cd_UF=@CdUF")
    End If

    Return colunas.ToString

  End Function

  ''' <summary>
  ''' Matches _obterSQLSelect but leaves out the checksum column, returning the stored data only.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef CdUF As Integer) As String

    Dim colunas As New System.Text.StringBuilder
    Dim possuiWhere As Boolean

    colunas.AppendLine("SELECT ")
    colunas.AppendLine("       UF.Cd_UF,")
    colunas.AppendLine("       UF.Cd_UfIBGE,")
    colunas.AppendLine("       UF.Ds_PerfilPAF,")
    colunas.AppendLine("       UF.Ds_SiglaUF,")
    colunas.AppendLine("       UF.Ic_Sincronizado,")
    colunas.AppendLine("       UF.Nm_UF")
    colunas.AppendLine("FROM   UF")

    If CdUF <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("UF.Cd_UF=@CdUF")
    End If

    Return colunas.ToString

  End Function

  ''' <summary>
  ''' Returns BINARY_CHECKSUM(*) only. No_CheckSumPAF is also a UF column, so running
  ''' _selectUpDateCheckSumDeRegistroPAFSQL can change this value; compare checksums taken on the
  ''' same side of that update.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdUF As Integer) As String

    Dim colunas As New System.Text.StringBuilder
    Dim possuiWhere As Boolean

    colunas.AppendLine("SELECT ")
    colunas.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    colunas.AppendLine("FROM   UF")

    If CdUF <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("UF.Cd_UF=@CdUF")
    End If

    Return colunas.ToString

  End Function

#End Region 'Consultar

#Region "Gravar"

  ''' <summary>
  ''' All six columns are written, including the key Cd_UF, so the caller supplies the code rather
  ''' than the database generating it.
  ''' </summary>
  Friend Shared Function _consultarSQLInsert() As String

    Dim colunas As New System.Text.StringBuilder

    colunas.AppendLine("INSERT INTO UF")
    colunas.AppendLine("           (Cd_UF")
    colunas.AppendLine("           ,Cd_UfIBGE")
    colunas.AppendLine("           ,Ds_PerfilPAF")
    colunas.AppendLine("           ,Ds_SiglaUF")
    colunas.AppendLine("           ,Ic_Sincronizado")
    colunas.AppendLine("           ,Nm_UF)")
    colunas.AppendLine("VALUES")
    colunas.AppendLine("           (@Cd_UF")
    colunas.AppendLine("           ,@Cd_UfIBGE")
    colunas.AppendLine("           ,@Ds_PerfilPAF")
    colunas.AppendLine("           ,@Ds_SiglaUF")
    colunas.AppendLine("           ,@Ic_Sincronizado")
    colunas.AppendLine("           ,@Nm_UF)")

    Return colunas.ToString

  End Function

  ''' <summary>
  ''' Every non-key column is overwritten, so the caller binds all five values, not only the changed
  ''' ones.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String

    Dim colunas As New System.Text.StringBuilder

    colunas.AppendLine("Update UF")
    colunas.AppendLine("SET    Cd_UfIBGE = @Cd_UfIBGE")
    colunas.AppendLine("      ,Ds_PerfilPAF = @Ds_PerfilPAF")
    colunas.AppendLine("      ,Ds_SiglaUF = @Ds_SiglaUF")
    colunas.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
    colunas.AppendLine("      ,Nm_UF = @Nm_UF")
    colunas.AppendLine("WHERE  Cd_UF = @Cd_UF")

    Return colunas.ToString

  End Function

  ''' <summary>
  ''' Removes the row with the given Cd_UF. CheckSumTabela is not touched here, so the table count
  ''' check reports a difference until _selectUpDateCheckSumDeTabelaPAFSQL runs.
  ''' </summary>
  Friend Shared Function _consultarSQLDelete() As String

    Dim colunas As New System.Text.StringBuilder

    colunas.AppendLine("DELETE ")
    colunas.AppendLine("FROM   UF")
    colunas.AppendLine("WHERE  Cd_UF = @Cd_UF")

    Return colunas.ToString

  End Function

#End Region 'Gravar

#Region "PAF"

  ''' <summary>
  ''' The checksum input is the fixed literal followed by Cd_UfIBGE, Ds_PerfilPAF, Ds_SiglaUF,
  ''' Ic_Sincronizado and Nm_UF. This list and its order must match
  ''' _selectValidarCheckSumDeRegistroPAFSQL exactly.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

    Dim colunas As New System.Text.StringBuilder

    colunas.AppendLine("Update UF")
    colunas.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'" & ",Cd_UfIBGE")
    colunas.AppendLine("      ,Ds_PerfilPAF")
    colunas.AppendLine("      ,Ds_SiglaUF")
    colunas.AppendLine("      ,Ic_Sincronizado")
    colunas.AppendLine("      ,Nm_UF)")
    colunas.AppendLine("WHERE  Cd_UF = @Cd_UF")

    Return colunas.ToString

  End Function

  ''' <summary>
  ''' Stores the current row count of UF: with 5 rows, No_CheckSum becomes 5. Zero rows are updated
  ''' when CheckSumTabela lacks an entry named 'UF'.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

    Dim colunas As New System.Text.StringBuilder

    colunas.AppendLine("UPDATE CheckSumTabela")
    colunas.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) " & "FROM UF)")
    colunas.AppendLine("WHERE  Nm_Tabela = 'UF'")

    Return colunas.ToString

  End Function

  ''' <summary>
  ''' Returns the current count minus the stored count. A stored 5 with 4 rows now gives -1, a
  ''' negative result meaning rows were removed since the count was stored.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

    Dim colunas As New System.Text.StringBuilder

    colunas.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
    colunas.AppendLine("                             FROM   CheckSumTabela")
    colunas.AppendLine("                            WHERE  Nm_Tabela = " & "'UF') As Qt_DiferencaCheckSum")
    colunas.AppendLine("FROM   " & "UF")

    Return colunas.ToString

  End Function

  Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

    Dim colunas As New System.Text.StringBuilder

    colunas.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'" & ",Cd_UfIBGE")
    colunas.AppendLine("      ,Ds_PerfilPAF")
    colunas.AppendLine("      ,Ds_SiglaUF")
    colunas.AppendLine("      ,Ic_Sincronizado")
    colunas.AppendLine("      ,Nm_UF)")
    colunas.AppendLine("FROM   UF")
    colunas.AppendLine("WHERE  Cd_UF = @Cd_UF")

    Return colunas.ToString

  End Function

#End Region 'PAF

End Class
