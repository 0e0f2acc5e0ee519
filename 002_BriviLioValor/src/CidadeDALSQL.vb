''' <summary>
''' Builds the SQL text for the Cidade table's data access; every function only returns a string,
''' and the caller must bind each @ parameter it names and run it.
''' </summary>
Class CidadeDALSQL
    ''' <summary>
    ''' Reads the next city code and then advances the sequencer in the same batch. The SELECT runs
    ''' before the UPDATE, so the value returned is the one before the increment. The code is the
    ''' sequence number and Parametro.No_BD joined as text and then converted to an integer:
    ''' sequence 15 with No_BD 3 gives '15' + '3' = '153', so 153. The FROM lists both tables with
    ''' no join condition, so each Parametro row pairs with the sequencer row.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        SQL.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Cidade'")
        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Cidade'")

        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Each argument left at 0 or blank drops its filter, so a call with no arguments returns every
    ''' city with its UF.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCidade As Int32 = 0, Optional ByVal CdUF As Int32 = 0, Optional ByVal NmCidade As String = "", Optional ByVal DsSiglaUF As String = "") As String

        Dim SQL As New System.Text.StringBuilder
        ' Stays False until the first filter writes WHERE; each later filter is then prefixed with
        ' And. For CdUF=5 and NmCidade="SAO%" the tail is WHERE Cidade.Cd_UF=@CdUF And
        ' Upper(Cidade.Nm_Cidade) Like @NmCidade.
        Dim PrimerioParametro As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Cidade.Cd_Cidade,")
        SQL.AppendLine("       Cidade.Cd_CidadeIBGE,")
        SQL.AppendLine("       Cidade.Cd_EpFinal,")
        SQL.AppendLine("       Cidade.Cd_EpInicial,")
        SQL.AppendLine("       Cidade.Cd_UF,")
        SQL.AppendLine("       Cidade.Ic_Sincronizado,")
        SQL.AppendLine("       Cidade.Nm_Cidade,")
        SQL.AppendLine("       UF.Ds_SiglaUF,")
        SQL.AppendLine("       UF.Nm_UF,")
        ' BINARY_CHECKSUM(*) is computed over every column of the joined Cidade and UF row.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Cidade")
        SQL.AppendLine("       INNER JOIN UF On UF.Cd_UF = Cidade.Cd_UF")

        If CdCidade <> 0 Then
            If PrimerioParametro = False Then
                SQL.AppendLine("WHERE    ")
                PrimerioParametro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Cidade.Cd_Cidade=@CdCidade")
        End If
        If CdUF <> 0 Then
            If PrimerioParametro = False Then
                SQL.AppendLine("WHERE    ")
                PrimerioParametro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Cidade.Cd_UF=@CdUF")
        End If

        ' Trim is called on the argument, so passing Nothing instead of a string raises a
        ' NullReferenceException here.
        If NmCidade.Trim() <> "" Then
            If PrimerioParametro = False Then
                SQL.AppendLine("WHERE    ")
                PrimerioParametro = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' Only the column is upper-cased and no wildcards are added, so the @NmCidade value
            ' must already be upper case and carry any % it needs.
            SQL.AppendLine("Upper(Cidade.Nm_Cidade) Like @NmCidade")
        End If

        If DsSiglaUF.Trim() <> "" Then
            If PrimerioParametro = False Then
                SQL.AppendLine("WHERE    ")
                PrimerioParametro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(UF.Ds_SiglaUF) Like @DsSiglaUF")
        End If

        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Same columns and join as the query above, filtered by code only; CdCidade is passed ByRef
    ''' but never changed, and 0 leaves out the WHERE so all cities come back.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdCidade As Int32) As String

        Dim SQL As New System.Text.StringBuilder
        Dim PrimerioParametro As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Cidade.Cd_Cidade,")
        SQL.AppendLine("       Cidade.Cd_CidadeIBGE,")
        SQL.AppendLine("       Cidade.Cd_EpFinal,")
        SQL.AppendLine("       Cidade.Cd_EpInicial,")
        SQL.AppendLine("       Cidade.Cd_UF,")
        SQL.AppendLine("       Cidade.Ic_Sincronizado,")
        SQL.AppendLine("       Cidade.Nm_Cidade,")
        SQL.AppendLine("       UF.Ds_SiglaUF,")
        SQL.AppendLine("       UF.Nm_UF,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Cidade")
        SQL.AppendLine("       INNER JOIN UF On UF.Cd_UF = Cidade.Cd_UF")

        If CdCidade <> 0 Then
            If PrimerioParametro = False Then
                SQL.AppendLine("WHERE    ")
                PrimerioParametro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Cidade.Cd_Cidade=@CdCidade")
        End If

        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Reads Cidade alone, with no UF join and no checksum, so a city is found even without a
    ''' matching UF row.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCidade As Int32) As String

        Dim SQL As New System.Text.StringBuilder
        Dim PrimerioParametro As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Cidade.Cd_Cidade,")
        SQL.AppendLine("       Cidade.Cd_CidadeIBGE,")
        SQL.AppendLine("       Cidade.Cd_EpFinal,")
        SQL.AppendLine("       Cidade.Cd_EpInicial,")
        SQL.AppendLine("       Cidade.Cd_UF,")
        SQL.AppendLine("       Cidade.Ic_Sincronizado,")
        SQL.AppendLine("       Cidade.Nm_Cidade")
        SQL.AppendLine("FROM   Cidade")

        If CdCidade <> 0 Then
            If PrimerioParametro = False Then
                SQL.AppendLine("WHERE    ")
                PrimerioParametro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Cidade.Cd_Cidade=@CdCidade")
        End If

        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Uses the same FROM and join as the full select, so BINARY_CHECKSUM(*) is taken over the same
    ''' columns as the No_CheckSum returned there.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCidade As Int32) As String

        Dim SQL As New System.Text.StringBuilder
        Dim PrimerioParametro As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Cidade")
        SQL.AppendLine("       INNER JOIN UF On UF.Cd_UF = Cidade.Cd_UF")

        If CdCidade <> 0 Then
            If PrimerioParametro = False Then
                SQL.AppendLine("WHERE    ")
                PrimerioParametro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Cidade.Cd_Cidade=@CdCidade")
        End If

        Return SQL.ToString()

    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("INSERT INTO Cidade")
        SQL.AppendLine("           (Cd_Cidade")
        SQL.AppendLine("           ,Cd_CidadeIBGE")
        SQL.AppendLine("           ,Cd_EpFinal")
        SQL.AppendLine("           ,Cd_EpInicial")
        SQL.AppendLine("           ,Cd_UF")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Nm_Cidade)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Cidade")
        SQL.AppendLine("           ,@Cd_CidadeIBGE")
        SQL.AppendLine("           ,@Cd_EpFinal")
        SQL.AppendLine("           ,@Cd_EpInicial")
        SQL.AppendLine("           ,@Cd_UF")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Nm_Cidade)")

        Return SQL.ToString()
    End Function

    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update Cidade")
        SQL.AppendLine("SET    Cd_CidadeIBGE = @Cd_CidadeIBGE")
        SQL.AppendLine("      ,Cd_EpFinal = @Cd_EpFinal")
        SQL.AppendLine("      ,Cd_EpInicial = @Cd_EpInicial")
        SQL.AppendLine("      ,Cd_UF = @Cd_UF")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_Cidade = @Nm_Cidade")
        SQL.AppendLine("WHERE  Cd_Cidade = @Cd_Cidade")

        Return SQL.ToString()

    End Function

    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   Cidade")
        SQL.AppendLine("WHERE  Cd_Cidade = @Cd_Cidade")

        Return SQL.ToString()


    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update Cidade")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_CidadeIBGE")
        SQL.AppendLine("      ,Cd_EpFinal")
        SQL.AppendLine("      ,Cd_EpInicial")
        SQL.AppendLine("      ,Cd_UF")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_Cidade")
        SQL.AppendLine("WHERE  Cd_Cidade = @Cd_Cidade")

        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Writes the current number of Cidade rows into the CheckSumTabela row named 'Cidade'.
    ''' Count(*) always returns a number, so the IsNull default of 0 is never used.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Cidade)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'Cidade'")

        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count: 0 when they agree. For example, 120
    ''' rows against a stored 118 gives 2. If CheckSumTabela has no 'Cidade' row, the subquery
    ''' yields NULL and so does the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'Cidade') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM Cidade")

        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Subtracts a freshly computed checksum, built from the same literal and columns, from the
    ''' stored No_ChecksumPAF, so a row whose values are unchanged gives 0.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_CidadeIBGE")
        SQL.AppendLine("      ,Cd_EpFinal")
        SQL.AppendLine("      ,Cd_EpInicial")
        SQL.AppendLine("      ,Cd_UF")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_Cidade")
        SQL.AppendLine("WHERE  Cd_Cidade = @Cd_Cidade")

        Return SQL.ToString()

    End Function
End Class
