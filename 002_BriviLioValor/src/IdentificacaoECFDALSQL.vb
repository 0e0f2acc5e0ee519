Friend Class IdentificacaoECFDALSQL

#Region " Atributos "


#End Region

#Region " Métodos "

#Region " Identificador "

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim stTextoSQL As New System.Text.StringBuilder

        Return stTextoSQL.ToString
    End Function
#End Region

#Region " IdentificacaoECF "

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdMarcaECF As Integer = Nothing, Optional ByVal CdModelo As Integer = Nothing, Optional ByVal CdVersao As Integer = Nothing) As String

        Dim stTextoSQL As New System.Text.StringBuilder
        ' Starts False. The first filter appended emits WHERE and sets it, and every later filter
        ' emits And instead, which keeps the clause valid for any subset of the three codes.
        Dim blnJaTemWhere As Boolean
        stTextoSQL.AppendLine("SELECT ")
        stTextoSQL.AppendLine("       IdentificacaoECF.Cd_MarcaECF,")
        stTextoSQL.AppendLine("       IdentificacaoECF.Cd_Modelo,")
        stTextoSQL.AppendLine("       IdentificacaoECF.Cd_Versao,")
        stTextoSQL.AppendLine("       IdentificacaoECF.Ds_MarcaECF,")
        stTextoSQL.AppendLine("       IdentificacaoECF.Ds_ModeloECF,")
        stTextoSQL.AppendLine("       IdentificacaoECF.Ds_TipoECF,")
        stTextoSQL.AppendLine("       IdentificacaoECF.Ds_VersaoSoftwareBasicoECF,")
        stTextoSQL.AppendLine("       IdentificacaoECF.Ic_Sincronizado,")
        ' BINARY_CHECKSUM(*) hashes every column of the row, including unlisted ones such as
        ' No_CheckSumPAF, so No_CheckSum differs when any column differs; collisions are possible,
        ' so equal values do not prove equal rows.
        stTextoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stTextoSQL.AppendLine("FROM   IdentificacaoECF")

        If CdMarcaECF <> Nothing Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            stTextoSQL.AppendLine("IdentificacaoECF.Cd_MarcaECF=@CdMarcaECF")
        End If

        If CdModelo <> Nothing Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            stTextoSQL.AppendLine("IdentificacaoECF.Cd_Modelo=@CdModelo")
        End If

        If CdVersao <> Nothing Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            stTextoSQL.AppendLine("IdentificacaoECF.Cd_Versao=@CdVersao")
        End If

        Return stTextoSQL.ToString
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect. The ByRef codes are only read, never
    ''' assigned, and a 0 code still drops its filter, so this lookup can return several rows.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdMarcaECF As Integer, ByRef CdModelo As Integer, ByRef CdVersao As Integer) As String

        Dim stTextoSQL As New System.Text.StringBuilder
        Dim blnJaTemWhere As Boolean

        stTextoSQL.AppendLine("SELECT ")
        stTextoSQL.AppendLine("       IdentificacaoECF.Cd_MarcaECF,")
        stTextoSQL.AppendLine("       IdentificacaoECF.Cd_Modelo,")
        stTextoSQL.AppendLine("       IdentificacaoECF.Cd_Versao,")
        stTextoSQL.AppendLine("       IdentificacaoECF.Ds_MarcaECF,")
        stTextoSQL.AppendLine("       IdentificacaoECF.Ds_ModeloECF,")
        stTextoSQL.AppendLine("       IdentificacaoECF.Ds_TipoECF,")
        stTextoSQL.AppendLine("       IdentificacaoECF.Ds_VersaoSoftwareBasicoECF,")
        stTextoSQL.AppendLine("       IdentificacaoECF.Ic_Sincronizado,")
        stTextoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stTextoSQL.AppendLine("FROM   IdentificacaoECF")

        If CdMarcaECF <> Nothing Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            stTextoSQL.AppendLine("IdentificacaoECF.Cd_MarcaECF=@CdMarcaECF")
        End If

        If CdModelo <> Nothing Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            stTextoSQL.AppendLine("IdentificacaoECF.Cd_Modelo=@CdModelo")
        End If

        If CdVersao <> Nothing Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            stTextoSQL.AppendLine("IdentificacaoECF.Cd_Versao=@CdVersao")
        End If

        Return stTextoSQL.ToString
    End Function

    ''' <summary>
    ''' Uses the same filter logic as _obterSQLSelect, but the column list stops at Ic_Sincronizado
    ''' with no checksum column, so a caller only needs to check whether any row comes back.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdMarcaECF As Integer, ByRef CdModelo As Integer, ByRef CdVersao As Integer) As String

        Dim stTextoSQL As New System.Text.StringBuilder
        Dim blnJaTemWhere As Boolean

        stTextoSQL.AppendLine("SELECT ")
        stTextoSQL.AppendLine("       IdentificacaoECF.Cd_MarcaECF,")
        stTextoSQL.AppendLine("       IdentificacaoECF.Cd_Modelo,")
        stTextoSQL.AppendLine("       IdentificacaoECF.Cd_Versao,")
        stTextoSQL.AppendLine("       IdentificacaoECF.Ds_MarcaECF,")
        stTextoSQL.AppendLine("       IdentificacaoECF.Ds_ModeloECF,")
        stTextoSQL.AppendLine("       IdentificacaoECF.Ds_TipoECF,")
        stTextoSQL.AppendLine("       IdentificacaoECF.Ds_VersaoSoftwareBasicoECF,")
        stTextoSQL.AppendLine("       IdentificacaoECF.Ic_Sincronizado")
        stTextoSQL.AppendLine("FROM   IdentificacaoECF")

        If CdMarcaECF <> Nothing Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            stTextoSQL.AppendLine("IdentificacaoECF.Cd_MarcaECF=@CdMarcaECF")
        End If

        If CdModelo <> Nothing Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            stTextoSQL.AppendLine("IdentificacaoECF.Cd_Modelo=@CdModelo")
        End If

        If CdVersao <> Nothing Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            stTextoSQL.AppendLine("IdentificacaoECF.Cd_Versao=@CdVersao")
        End If

        Return stTextoSQL.ToString
    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) for the rows matched by the same key filters. With all three
    ''' codes at 0 it returns one value per row of the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdMarcaECF As Integer, ByRef CdModelo As Integer, ByRef CdVersao As Integer) As String

        Dim stTextoSQL As New System.Text.StringBuilder
        Dim blnJaTemWhere As Boolean

        stTextoSQL.AppendLine("SELECT ")
        stTextoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stTextoSQL.AppendLine("FROM   IdentificacaoECF")

        If CdMarcaECF <> Nothing Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            stTextoSQL.AppendLine("IdentificacaoECF.Cd_MarcaECF=@CdMarcaECF")
        End If

        If CdModelo <> Nothing Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            stTextoSQL.AppendLine("IdentificacaoECF.Cd_Modelo=@CdModelo")
        End If

        If CdVersao <> Nothing Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            stTextoSQL.AppendLine("IdentificacaoECF.Cd_Versao=@CdVersao")
        End If

        Return stTextoSQL.ToString
    End Function
    ''' <summary>
    ''' Each of the eight parameters must be bound. No_CheckSumPAF is not written here;
    ''' _selectUpDateCheckSumDeRegistroPAFSQL is what fills it for a row.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim stTextoSQL As New System.Text.StringBuilder

        stTextoSQL.AppendLine("INSERT INTO IdentificacaoECF")
        stTextoSQL.AppendLine("           (Cd_MarcaECF")
        stTextoSQL.AppendLine("           ,Cd_Modelo")
        stTextoSQL.AppendLine("           ,Cd_Versao")
        stTextoSQL.AppendLine("           ,Ds_MarcaECF")
        stTextoSQL.AppendLine("           ,Ds_ModeloECF")
        stTextoSQL.AppendLine("           ,Ds_TipoECF")
        stTextoSQL.AppendLine("           ,Ds_VersaoSoftwareBasicoECF")
        stTextoSQL.AppendLine("           ,Ic_Sincronizado)")
        stTextoSQL.AppendLine("VALUES")
        stTextoSQL.AppendLine("           (@Cd_MarcaECF")
        stTextoSQL.AppendLine("           ,@Cd_Modelo")
        stTextoSQL.AppendLine("           ,@Cd_Versao")
        stTextoSQL.AppendLine("           ,@Ds_MarcaECF")
        stTextoSQL.AppendLine("           ,@Ds_ModeloECF")
        stTextoSQL.AppendLine("           ,@Ds_TipoECF")
        stTextoSQL.AppendLine("           ,@Ds_VersaoSoftwareBasicoECF")
        stTextoSQL.AppendLine("           ,@Ic_Sincronizado)")

        Return stTextoSQL.ToString
    End Function

    ''' <summary>
    ''' Rewrites the descriptive columns and Ic_Sincronizado of one row. The three codes appear only
    ''' in WHERE, so this statement cannot change a row's key.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim stTextoSQL As New System.Text.StringBuilder

        stTextoSQL.AppendLine("Update IdentificacaoECF")
        stTextoSQL.AppendLine("SET    Ds_MarcaECF = @Ds_MarcaECF")
        stTextoSQL.AppendLine("      ,Ds_ModeloECF = @Ds_ModeloECF")
        stTextoSQL.AppendLine("      ,Ds_TipoECF = @Ds_TipoECF")
        stTextoSQL.AppendLine("      ,Ds_VersaoSoftwareBasicoECF = @Ds_VersaoSoftwareBasicoECF")
        stTextoSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        stTextoSQL.AppendLine("WHERE  Cd_MarcaECF = @Cd_MarcaECF")
        stTextoSQL.AppendLine("       And Cd_Modelo = @Cd_Modelo")
        stTextoSQL.AppendLine("       And Cd_Versao = @Cd_Versao")

        Return stTextoSQL.ToString
    End Function

    ''' <summary>
    ''' All three codes are required here, with no optional filtering. CheckSumTabela is not
    ''' refreshed, so after one row is removed the table validation returns -1 until
    ''' _selectUpDateCheckSumDeTabelaPAFSQL runs.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim stTextoSQL As New System.Text.StringBuilder

        stTextoSQL.AppendLine("DELETE ")
        stTextoSQL.AppendLine("FROM   IdentificacaoECF")
        stTextoSQL.AppendLine("WHERE  Cd_MarcaECF = @Cd_MarcaECF")
        stTextoSQL.AppendLine("       And Cd_Modelo = @Cd_Modelo")
        stTextoSQL.AppendLine("       And Cd_Versao = @Cd_Versao")

        Return stTextoSQL.ToString
    End Function

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM over a fixed literal plus the four description
    ''' columns and Ic_Sincronizado of one row. The key codes are not hashed.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim stTextoSQL As New System.Text.StringBuilder

        stTextoSQL.AppendLine("Update IdentificacaoECF")
        ' The literal and the argument order must stay identical to those in
        ' _selectValidarCheckSumDeRegistroPAFSQL. BINARY_CHECKSUM depends on argument order, so
        ' any mismatch makes every row report a nonzero difference.
        stTextoSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_MarcaECF")
        stTextoSQL.AppendLine("      ,Ds_ModeloECF")
        stTextoSQL.AppendLine("      ,Ds_TipoECF")
        stTextoSQL.AppendLine("      ,Ds_VersaoSoftwareBasicoECF")
        stTextoSQL.AppendLine("      ,Ic_Sincronizado)")
        stTextoSQL.AppendLine("WHERE  Cd_MarcaECF = @Cd_MarcaECF")
        stTextoSQL.AppendLine("       And Cd_Modelo = @Cd_Modelo")
        stTextoSQL.AppendLine("       And Cd_Versao = @Cd_Versao")

        Return stTextoSQL.ToString()
    End Function
    ''' <summary>
    ''' Stores the current IdentificacaoECF row count, not a hash, on the CheckSumTabela row named
    ''' IdentificacaoECF. If that named row is missing, the update changes nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim stTextoSQL As New System.Text.StringBuilder

        stTextoSQL.AppendLine("UPDATE CheckSumTabela")
        stTextoSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM IdentificacaoECF)")
        stTextoSQL.AppendLine("WHERE  Nm_Tabela = 'IdentificacaoECF'")

        Return stTextoSQL.ToString()
    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim stTextoSQL As New System.Text.StringBuilder

        ' Returns the live row count minus the stored count. For example, 12 rows against a stored
        ' 12 gives 0, and 13 against 12 gives 1. If CheckSumTabela has no IdentificacaoECF row,
        ' the subquery is NULL and so is the result.
        stTextoSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        stTextoSQL.AppendLine("                             FROM   CheckSumTabela")
        stTextoSQL.AppendLine("                            WHERE  Nm_Tabela = 'IdentificacaoECF') As Qt_DiferencaCheckSum")
        stTextoSQL.AppendLine("FROM   IdentificacaoECF")

        Return stTextoSQL.ToString()
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim stTextoSQL As New System.Text.StringBuilder

        ' Returns the stored No_ChecksumPAF minus the recomputed hash for one row. The result is 0
        ' if the hashed columns are unchanged since the last record checksum update, and nonzero
        ' after an edit that skipped that update; no row comes back for an unknown key.
        stTextoSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ds_MarcaECF")
        stTextoSQL.AppendLine("      ,Ds_ModeloECF")
        stTextoSQL.AppendLine("      ,Ds_TipoECF")
        stTextoSQL.AppendLine("      ,Ds_VersaoSoftwareBasicoECF")
        stTextoSQL.AppendLine("      ,Ic_Sincronizado)")
        stTextoSQL.AppendLine("FROM   IdentificacaoECF")
        stTextoSQL.AppendLine("WHERE  Cd_MarcaECF = @Cd_MarcaECF")
        stTextoSQL.AppendLine("       And Cd_Modelo = @Cd_Modelo")
        stTextoSQL.AppendLine("       And Cd_Versao = @Cd_Versao")

        Return stTextoSQL.ToString()
    End Function

#End Region

#End Region

End Class
