''' <summary>
''' Builds the SQL text for MFDItensCadastrados, the items registered in the memory file, keyed by
''' Codigo. In the import query, receipt items reach this table through IDCodigoItem, not Codigo.
''' </summary>
Friend Class MFDItensCadastradosDALSQL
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
    Friend Shared Function _consultarSQLSelect(Optional Codigo As String = "") As String
        ' Codigo is matched with Like, so % and _ in the parameter act as wildcards; without them
        ' the match behaves like equality. A blank Codigo drops the filter and returns every item.
        ' Codigo must not be Nothing, because Trim is called on it.
        Dim Str As New Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       MFDItensCadastrados.Codigo,")
        Str.AppendLine("       MFDItensCadastrados.Descricao,")
        Str.AppendLine("       MFDItensCadastrados.Ic_Sincronizado,")
        Str.AppendLine("       MFDItensCadastrados.IDCodigoItem,")
        Str.AppendLine("       MFDItensCadastrados.UnidMedida,")
        ' As in MFDIdentidadeECFDALSQL, No_CheckSum covers every column of the row, not only the
        ' listed ones.
        Str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Str.AppendLine("FROM   MFDItensCadastrados")

        Dim existeWhere As Boolean

        If Codigo.Trim() <> "" Then
            If Not existeWhere Then
                Str.AppendLine("WHERE    ")
                existeWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("Upper(MFDItensCadastrados.Codigo) Like @Codigo")
        End If

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera script SQL utilizado para obtenção de dados.
    ''' </summary>
    ''' <param name="Codigo">Chave primaria para persistencia utilizada.</param>
    Friend Shared Function _obterSQLSelect(ByRef Codigo As String) As String
        ' Builds the same columns as _consultarSQLSelect, but matches the key Codigo with = as
        ' the update does, so a Codigo containing % or _ returns only its own row.
        Dim Str As New Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       MFDItensCadastrados.Codigo,")
        Str.AppendLine("       MFDItensCadastrados.Descricao,")
        Str.AppendLine("       MFDItensCadastrados.Ic_Sincronizado,")
        Str.AppendLine("       MFDItensCadastrados.IDCodigoItem,")
        Str.AppendLine("       MFDItensCadastrados.UnidMedida,")
        Str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Str.AppendLine("FROM   MFDItensCadastrados")

        Dim existeWhere As Boolean

        If Codigo.Trim() <> "" Then
            If Not existeWhere Then
                Str.AppendLine("WHERE    ")
                existeWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("MFDItensCadastrados.Codigo = @Codigo")
        End If

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera script SQL para validar se o registro ja existe cadastrado.
    ''' </summary>
    ''' <param name="Codigo">Chave primaria para persistencia utilizada.</param>
    Friend Shared Function _existeSQLSelect(ByRef Codigo As String) As String
        ' Selects the same columns as _obterSQLSelect without No_CheckSum, matching Codigo with =
        ' as the update does.
        Dim Str As New Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       MFDItensCadastrados.Codigo,")
        Str.AppendLine("       MFDItensCadastrados.Descricao,")
        Str.AppendLine("       MFDItensCadastrados.Ic_Sincronizado,")
        Str.AppendLine("       MFDItensCadastrados.IDCodigoItem,")
        Str.AppendLine("       MFDItensCadastrados.UnidMedida")
        Str.AppendLine("FROM   MFDItensCadastrados")

        Dim existeWhere As Boolean

        If Codigo.Trim() <> "" Then
            If Not existeWhere Then
                Str.AppendLine("WHERE    ")
                existeWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("MFDItensCadastrados.Codigo = @Codigo")
        End If

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera script SQL para obtenção do checksum do registro.
    ''' </summary>
    ''' <param name="Codigo">Chave primaria para persistencia utilizada.</param>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef Codigo As String) As String
        ' Codigo is matched with =, as in _obterSQLSelect. A blank Codigo drops the filter and can
        ' give several checksums.
        Dim Str As New Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Str.AppendLine("FROM   MFDItensCadastrados")

        Dim existeWhere As Boolean

        If Codigo.Trim() <> "" Then
            If Not existeWhere Then
                Str.AppendLine("WHERE    ")
                existeWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("MFDItensCadastrados.Codigo = @Codigo")
        End If

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera Script SQL para insert.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim Str As New Text.StringBuilder

        Str.AppendLine("INSERT INTO MFDItensCadastrados")
        Str.AppendLine("           (Codigo")
        Str.AppendLine("           ,Descricao")
        Str.AppendLine("           ,Ic_Sincronizado")
        Str.AppendLine("           ,IDCodigoItem")
        Str.AppendLine("           ,UnidMedida)")
        Str.AppendLine("VALUES")
        Str.AppendLine("           (@Codigo")
        Str.AppendLine("           ,@Descricao")
        Str.AppendLine("           ,@Ic_Sincronizado")
        Str.AppendLine("           ,@IDCodigoItem")
        Str.AppendLine("           ,@UnidMedida)")

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera Script SQL para update.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim Str As New Text.StringBuilder

        ' Codigo stays out of SET and is matched with =, so wildcards in @Codigo are taken
        ' literally here, unlike in the selects.
        Str.AppendLine("Update MFDItensCadastrados")
        Str.AppendLine("SET    Descricao = @Descricao")
        Str.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        Str.AppendLine("      ,IDCodigoItem = @IDCodigoItem")
        Str.AppendLine("      ,UnidMedida = @UnidMedida")
        Str.AppendLine("WHERE  Codigo = @Codigo")

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera Script SQL para DELETE.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim Str As New Text.StringBuilder

        ' Codigo is matched with =, so wildcards in @Codigo are taken literally.
        Str.AppendLine("DELETE ")
        Str.AppendLine("FROM   MFDItensCadastrados")
        Str.AppendLine("WHERE  Codigo = @Codigo")

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera Script SQL para DELETE de todos.
    ''' </summary>
    Friend Shared Function _apagarTodosSQL() As String
        Dim Str As New Text.StringBuilder

        ' There is no WHERE, so this removes every registered item.
        Str.AppendLine("DELETE ")
        Str.AppendLine("FROM   MFDItensCadastrados")

        Return Str.ToString
    End Function
End Class
