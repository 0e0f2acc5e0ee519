Friend Class MFDIdentidadeECFDALSQL
    ''' <summary>
    ''' Gera o Script SQL para consulta dos dados possiveis de serem utilizados como chave primaria.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim Str As New Text.StringBuilder
        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera o Script SQL para pesquisa dos registros.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional IDNumSerie As String = "") As String
        Dim Str As New Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       MFDIdentidadeECF.Ic_Sincronizado,")
        Str.AppendLine("       MFDIdentidadeECF.IDNumSerie,")
        Str.AppendLine("       MFDIdentidadeECF.Marca,")
        Str.AppendLine("       MFDIdentidadeECF.Modelo,")
        Str.AppendLine("       MFDIdentidadeECF.Tipo,")
        ' BINARY_CHECKSUM(*) covers every column of MFDIdentidadeECF, not only the five listed, so
        ' it equals the No_CheckSum from _obterNoCheckSumSQLSelect for the same row.
        Str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Str.AppendLine("FROM   MFDIdentidadeECF")

        ' Starts False, as every Visual Basic Boolean does, so the first condition appended opens
        ' with WHERE.
        Dim existeWhere As Boolean

        ' IDNumSerie must not be Nothing, since Trim is called on it; an empty or all-blank value
        ' adds no filter and the query returns every row.
        If IDNumSerie.Trim() <> "" Then
            If Not existeWhere Then
                Str.AppendLine("WHERE    ")
                existeWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            ' The column is upper-cased but the parameter is not, so under a case-sensitive
            ' collation a stored 'ab12' becomes 'AB12' and matches only when @IDNumSerie is bound
            ' as 'AB12'.
            Str.AppendLine("Upper(MFDIdentidadeECF.IDNumSerie) =@IDNumSerie")
        End If

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera script SQL utilizado para obtenção de dados.
    ''' </summary>
    ''' <param name="IDNumSerie">Chave primaria para persistencia utilizada.</param>
    Friend Shared Function _obterSQLSelect(ByRef IDNumSerie As String) As String
        ' Produces the same text as _consultarSQLSelect, but the key is required; the ByRef key is
        ' only read, never assigned.
        Dim Str As New Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       MFDIdentidadeECF.Ic_Sincronizado,")
        Str.AppendLine("       MFDIdentidadeECF.IDNumSerie,")
        Str.AppendLine("       MFDIdentidadeECF.Marca,")
        Str.AppendLine("       MFDIdentidadeECF.Modelo,")
        Str.AppendLine("       MFDIdentidadeECF.Tipo,")
        Str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Str.AppendLine("FROM   MFDIdentidadeECF")

        Dim existeWhere As Boolean

        If IDNumSerie.Trim() <> "" Then
            If Not existeWhere Then
                Str.AppendLine("WHERE    ")
                existeWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("Upper(MFDIdentidadeECF.IDNumSerie) =@IDNumSerie")
        End If

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera script SQL para validar se o ECF ja existe cadastrado.
    ''' </summary>
    ''' <param name="IDNumSerie">Chave primaria para persistencia utilizada.</param>
    Friend Shared Function _existeECFSQLSelect(ByRef IDNumSerie As String) As String
        ' Reads the ECF table instead of MFDIdentidadeECF and returns only No_Serie, so any row
        ' coming back shows the serial is registered there.
        Dim Str As New Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       No_Serie")
        Str.AppendLine("FROM   ECF")

        Dim existeWhere As Boolean

        If IDNumSerie.Trim() <> "" Then
            If Not existeWhere Then
                Str.AppendLine("WHERE    ")
                existeWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            ' The same @IDNumSerie name is bound against ECF.No_Serie, with the column upper-cased
            ' as in the other selects.
            Str.AppendLine("Upper(ECF.No_Serie) =@IDNumSerie")
        End If

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera script SQL para validar se o registro ja existe cadastrado.
    ''' </summary>
    ''' <param name="IDNumSerie">Chave primaria para persistencia utilizada.</param>
    Friend Shared Function _existeSQLSelect(ByRef IDNumSerie As String) As String
        ' Same filter as _obterSQLSelect, without the checksum column.
        Dim Str As New Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       MFDIdentidadeECF.Ic_Sincronizado,")
        Str.AppendLine("       MFDIdentidadeECF.IDNumSerie,")
        Str.AppendLine("       MFDIdentidadeECF.Marca,")
        Str.AppendLine("       MFDIdentidadeECF.Modelo,")
        Str.AppendLine("       MFDIdentidadeECF.Tipo")
        Str.AppendLine("FROM   MFDIdentidadeECF")

        Dim existeWhere As Boolean

        If IDNumSerie.Trim() <> "" Then
            If Not existeWhere Then
                Str.AppendLine("WHERE    ")
                existeWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("Upper(MFDIdentidadeECF.IDNumSerie) =@IDNumSerie")
        End If

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera script SQL para obtenção do checksum do registro.
    ''' </summary>
    ''' <param name="IDNumSerie">Chave primaria para persistencia utilizada.</param>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IDNumSerie As String) As String
        Dim Str As New Text.StringBuilder
        Str.AppendLine("SELECT ")
        ' With a blank key the filter is dropped and one checksum per row of the table comes back.
        Str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Str.AppendLine("FROM   MFDIdentidadeECF")

        Dim existeWhere As Boolean

        If IDNumSerie.Trim() <> "" Then
            If Not existeWhere Then
                Str.AppendLine("WHERE    ")
                existeWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("Upper(MFDIdentidadeECF.IDNumSerie) =@IDNumSerie")
        End If

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera Script SQL para insert.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        ' Parameter names mirror the column names, and the caller must bind all five.
        Dim Str As New Text.StringBuilder

        Str.AppendLine("INSERT INTO MFDIdentidadeECF")
        Str.AppendLine("           (Ic_Sincronizado")
        Str.AppendLine("           ,IDNumSerie")
        Str.AppendLine("           ,Marca")
        Str.AppendLine("           ,Modelo")
        Str.AppendLine("           ,Tipo)")
        Str.AppendLine("VALUES")
        Str.AppendLine("           (@Ic_Sincronizado")
        Str.AppendLine("           ,@IDNumSerie")
        Str.AppendLine("           ,@Marca")
        Str.AppendLine("           ,@Modelo")
        Str.AppendLine("           ,@Tipo)")

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera Script SQL para update.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim Str As New Text.StringBuilder

        ' IDNumSerie appears only in the WHERE clause, so an update cannot change the key; it is
        ' compared with plain equality, without the Upper used by the selects.
        Str.AppendLine("Update MFDIdentidadeECF")
        Str.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        Str.AppendLine("      ,Marca = @Marca")
        Str.AppendLine("      ,Modelo = @Modelo")
        Str.AppendLine("      ,Tipo = @Tipo")
        Str.AppendLine("WHERE  IDNumSerie = @IDNumSerie")

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera Script SQL para DELETE.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim Str As New Text.StringBuilder

        ' Matches the key with plain equality, as the update does.
        Str.AppendLine("DELETE ")
        Str.AppendLine("FROM   MFDIdentidadeECF")
        Str.AppendLine("WHERE  IDNumSerie = @IDNumSerie")

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera Script SQL para DELETE de todos.
    ''' </summary>
    Friend Shared Function _apagarTodosSQL() As String
        Dim Str As New Text.StringBuilder

        ' No WHERE clause and no parameters, so every row of MFDIdentidadeECF is removed.
        Str.AppendLine("DELETE ")
        Str.AppendLine("FROM   MFDIdentidadeECF")

        Return Str.ToString
    End Function
End Class
