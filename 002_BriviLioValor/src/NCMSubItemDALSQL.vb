Imports System.Text
Imports System.String

''' <summary>
''' Builds SQL text only and never opens a connection or binds a value. Every @ name in a returned
''' command must be bound by the caller.
''' </summary>
Class NCMSubItemDALSQL

#Region "Métodos de construção de SQL"

#Region "Métodos SQL de consulta"

    ''' <summary>
    ''' Montar o lista as colunas que devem ser retornadas na consulta de identificador
    ''' </summary>
    ''' <returns>String contendo o SQL de consulta do Identificador da tabela</returns>
    ''' <remarks>Usado para montar de forma generica as consultas</remarks>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New StringBuilder
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Montar o objeto(SQL) de Select para a tabela NCMSubItem
    ''' </summary>
    ''' <returns>Uma string contendo o comando SQL</returns>
    ''' <remarks>Usado para montar de forma generica as consultas</remarks>
    Friend Shared Function _consultarSQLSelect(Optional CdNCMCapitulo As Integer = -1, Optional CdNCMItem As Integer = -1, Optional CdNCMPosicao As Integer = -1, Optional CdNCMSubItem As Integer = -1, Optional CdNCMSubPosicao As Integer = -1,
                                               Optional DsNCM As String = "", Optional NmNCMSubItem As String = "") As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       NCMSubItem.Cd_NCMCapitulo,")
        SQL.AppendLine("       NCMSubItem.Cd_NCMItem,")
        SQL.AppendLine("       NCMSubItem.Cd_NCMPosicao,")
        SQL.AppendLine("       NCMSubItem.Cd_NCMSubItem,")
        SQL.AppendLine("       NCMSubItem.Cd_NCMSubPosicao,")
        SQL.AppendLine("       NCMSubItem.Ds_NCM,")
        SQL.AppendLine("       NCMSubItem.Ic_Sincronizado,")
        SQL.AppendLine("       NCMSubItem.Nm_NCMSubItem,")
        SQL.AppendLine("       NCMSubItem.Dt_Inicio,")
        SQL.AppendLine("       NCMSubItem.Dt_Fim,")
        ' No_CheckSum is computed over the whole row when the query runs. It is not read from a
        ' stored column.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   NCMSubItem")

        ' Starts False, so the first active filter opens the WHERE and each later one is joined
        ' with And. With every argument at its default the query returns the whole table.
        Dim bNovoWhere As Boolean
        ' -1 means "no filter", so a row whose code really is -1 cannot be selected through this
        ' argument.
        If CdNCMCapitulo <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' The filter parameters have no underscore (@CdNCMCapitulo), while insert, update and
            ' delete use @Cd_NCMCapitulo. Bind the name that each returned command actually
            ' contains.
            SQL.AppendLine("NCMSubItem.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If
        If CdNCMItem <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubItem.Cd_NCMItem=@CdNCMItem")
        End If
        If CdNCMPosicao <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubItem.Cd_NCMPosicao=@CdNCMPosicao")
        End If
        If CdNCMSubItem <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubItem.Cd_NCMSubItem=@CdNCMSubItem")
        End If
        If CdNCMSubPosicao <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubItem.Cd_NCMSubPosicao=@CdNCMSubPosicao")
        End If
        ' Empty or all-blank text skips this filter. Nothing is not accepted, because Trim is
        ' called on it and throws NullReferenceException.
        If DsNCM.Trim <> "" Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' Only the column is upper-cased, so the caller must upper-case the value and add any
            ' % or _ wildcards itself. "CAVALO%" matches "Cavalos vivos" and "cavalo%" matches
            ' nothing.
            SQL.AppendLine("Upper(NCMSubItem.Ds_NCM) Like @DsNCM")
        End If
        If NmNCMSubItem.Trim <> "" Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(NCMSubItem.Nm_NCMSubItem) Like @NmNCMSubItem")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Montar o objeto(SQL) de Select para a tabela NCMSubItem
    ''' </summary>
    ''' <returns>Uma string contendo o comando SQL</returns>
    ''' <remarks>Usado para montar de forma generica as consultas</remarks>
    Friend Shared Function _obterSQLSelect(ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubItem As Integer, ByRef CdNCMSubPosicao As Integer) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       NCMSubItem.Cd_NCMCapitulo,")
        SQL.AppendLine("       NCMSubItem.Cd_NCMItem,")
        SQL.AppendLine("       NCMSubItem.Cd_NCMPosicao,")
        SQL.AppendLine("       NCMSubItem.Cd_NCMSubItem,")
        SQL.AppendLine("       NCMSubItem.Cd_NCMSubPosicao,")
        SQL.AppendLine("       NCMSubItem.Ds_NCM,")
        SQL.AppendLine("       NCMSubItem.Ic_Sincronizado,")
        SQL.AppendLine("       NCMSubItem.Nm_NCMSubItem,")
        SQL.AppendLine("       NCMSubItem.Dt_Inicio,")
        SQL.AppendLine("       NCMSubItem.Dt_Fim,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   NCMSubItem")

        ' Same WHERE building as _consultarSQLSelect. Passing all five codes narrows the query to
        ' that exact key, and passing -1 everywhere returns every row.
        Dim bNovoWhere As Boolean
        If CdNCMCapitulo <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubItem.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If
        If CdNCMItem <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubItem.Cd_NCMItem=@CdNCMItem")
        End If
        If CdNCMPosicao <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubItem.Cd_NCMPosicao=@CdNCMPosicao")
        End If
        If CdNCMSubItem <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubItem.Cd_NCMSubItem=@CdNCMSubItem")
        End If
        If CdNCMSubPosicao <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubItem.Cd_NCMSubPosicao=@CdNCMSubPosicao")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Montar o objeto(SQL) de existe para a tabela NCMSubItem
    ''' </summary>
    ''' <returns>Uma string contendo o comando SQL</returns>
    ''' <remarks>Usado para montar de forma generica as consultas</remarks>
    Friend Shared Function _existeSQLSelect(ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubItem As Integer, ByRef CdNCMSubPosicao As Integer) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       NCMSubItem.Cd_NCMCapitulo,")
        SQL.AppendLine("       NCMSubItem.Cd_NCMItem,")
        SQL.AppendLine("       NCMSubItem.Cd_NCMPosicao,")
        SQL.AppendLine("       NCMSubItem.Cd_NCMSubItem,")
        SQL.AppendLine("       NCMSubItem.Cd_NCMSubPosicao,")
        SQL.AppendLine("       NCMSubItem.Ds_NCM,")
        SQL.AppendLine("       NCMSubItem.Ic_Sincronizado,")
        SQL.AppendLine("       NCMSubItem.Nm_NCMSubItem,")
        SQL.AppendLine("       NCMSubItem.Dt_Inicio,")
        SQL.AppendLine("       NCMSubItem.Dt_Fim")
        SQL.AppendLine("FROM   NCMSubItem")

        Dim bNovoWhere As Boolean
        If CdNCMCapitulo <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubItem.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If
        If CdNCMItem <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubItem.Cd_NCMItem=@CdNCMItem")
        End If
        If CdNCMPosicao <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubItem.Cd_NCMPosicao=@CdNCMPosicao")
        End If
        If CdNCMSubItem <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubItem.Cd_NCMSubItem=@CdNCMSubItem")
        End If
        If CdNCMSubPosicao <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubItem.Cd_NCMSubPosicao=@CdNCMSubPosicao")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Montar o objeto(SQL) de Select para a tabela NCMSubItem tendo como retorno apenas o Checksum
    ''' </summary>
    ''' <param name="CdNCMCapitulo">Tipo Integer contendo o valor a ser utilizado no predicado WHERE (Ex.: CdNCMCapitulo = @CdNCMCapitulo). o Valor -1 desconsidera este parametro do WHERE.</param>
    ''' <param name="CdNCMItem">Tipo Integer contendo o valor a ser utilizado no predicado WHERE (Ex.: CdNCMItem = @CdNCMItem). o Valor -1 desconsidera este parametro do WHERE.</param>
    ''' <param name="CdNCMPosicao">Tipo Integer contendo o valor a ser utilizado no predicado WHERE (Ex.: CdNCMPosicao = @CdNCMPosicao). o Valor -1 desconsidera este parametro do WHERE.</param>
    ''' <param name="CdNCMSubItem">Tipo Integer contendo o valor a ser utilizado no predicado WHERE (Ex.: CdNCMSubItem = @CdNCMSubItem). o Valor -1 desconsidera este parametro do WHERE.</param>
    ''' <param name="CdNCMSubPosicao">Tipo Integer contendo o valor a ser utilizado no predicado WHERE (Ex.: CdNCMSubPosicao = @CdNCMSubPosicao). o Valor -1 desconsidera este parametro do WHERE.</param>
    ''' <returns>Uma string contendo o comando SQL</returns>
    ''' <remarks>Padrão utilizado para montar de forma generica as consultas visando evitar de desenvolver um codigo para cada banco em especifico. Ao executar o SQL contendo parametros deve-se preencher todos indepedententemente de ser utilizado ou não na montagem do predicado WHERE.</remarks>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubItem As Integer, ByRef CdNCMSubPosicao As Integer) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   NCMSubItem")

        Dim bNovoWhere As Boolean
        If CdNCMCapitulo <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubItem.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If
        If CdNCMItem <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubItem.Cd_NCMItem=@CdNCMItem")
        End If
        If CdNCMPosicao <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubItem.Cd_NCMPosicao=@CdNCMPosicao")
        End If
        If CdNCMSubItem <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubItem.Cd_NCMSubItem=@CdNCMSubItem")
        End If
        If CdNCMSubPosicao <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubItem.Cd_NCMSubPosicao=@CdNCMSubPosicao")
        End If
        Return SQL.ToString
    End Function

#End Region

#Region "Métodos SQL de inserção"

    ''' <summary>
    ''' Montar o objeto(SQL) de Insert para a tabela NCMSubItem
    ''' </summary>
    ''' <returns>Uma string contendo o comando SQL</returns>
    ''' <remarks>Usado para montar de forma generica a cláusula de inserção do objeto</remarks>
    Friend Shared Function _consultarSQLInsert() As String
        ' The column list and the VALUES list must stay in the same order, one parameter per
        ' column, using the underscored names.
        Dim SQL As New StringBuilder
        SQL.AppendLine("INSERT INTO NCMSubItem")
        SQL.AppendLine("           (Cd_NCMCapitulo")
        SQL.AppendLine("           ,Cd_NCMItem")
        SQL.AppendLine("           ,Cd_NCMPosicao")
        SQL.AppendLine("           ,Cd_NCMSubItem")
        SQL.AppendLine("           ,Cd_NCMSubPosicao")
        SQL.AppendLine("           ,Ds_NCM")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Nm_NCMSubItem")
        SQL.AppendLine("           ,Dt_Inicio")
        SQL.AppendLine("           ,Dt_Fim)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_NCMCapitulo")
        SQL.AppendLine("           ,@Cd_NCMItem")
        SQL.AppendLine("           ,@Cd_NCMPosicao")
        SQL.AppendLine("           ,@Cd_NCMSubItem")
        SQL.AppendLine("           ,@Cd_NCMSubPosicao")
        SQL.AppendLine("           ,@Ds_NCM")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Nm_NCMSubItem")
        SQL.AppendLine("           ,@Dt_Inicio")
        SQL.AppendLine("           ,@Dt_Fim)")
        Return SQL.ToString
    End Function

#End Region

#Region "Métodos SQL de atualização"

    ''' <summary>
    ''' Montar o objeto(SQL) de Update para a tabela NCMSubItem
    ''' </summary>
    ''' <returns>Uma string contendo o comando SQL</returns>
    ''' <remarks>Usado para montar de forma generica a cláusula de atualização do objeto</remarks>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Only non-key columns are set, and the five Cd_ codes identify the row. A code can't be
        ' changed here, so changing a code takes a delete plus an insert.
        Dim SQL As New StringBuilder
        SQL.AppendLine("Update NCMSubItem")
        SQL.AppendLine("SET    Ds_NCM = @Ds_NCM")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_NCMSubItem = @Nm_NCMSubItem")
        SQL.AppendLine("      ,Dt_Inicio = @Dt_Inicio")
        SQL.AppendLine("      ,Dt_Fim = @Dt_Fim")
        ' Every key part is compared with =, so -1 has no "skip" meaning here: it matches only
        ' rows whose code is -1.
        SQL.AppendLine("WHERE  Cd_NCMCapitulo = @Cd_NCMCapitulo")
        SQL.AppendLine("       And Cd_NCMItem = @Cd_NCMItem")
        SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
        SQL.AppendLine("       And Cd_NCMSubItem = @Cd_NCMSubItem")
        SQL.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")
        Return SQL.ToString
    End Function

#End Region

#Region "Métodos SQL de exclusão"

    ''' <summary>
    ''' Montar o objeto(SQL) de Delete para a tabela NCMSubItem
    ''' </summary>
    ''' <returns>Uma string contendo o comando SQL</returns>
    ''' <remarks>Usado para montar de forma generica a cláusula de exclusão do objeto</remarks>
    Friend Shared Function _consultarSQLDelete() As String
        ' Deletes only rows matching all five key parts; there is no optional-filter form of this
        ' command.
        Dim SQL As New StringBuilder
        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   NCMSubItem")
        SQL.AppendLine("WHERE  Cd_NCMCapitulo = @Cd_NCMCapitulo")
        SQL.AppendLine("       And Cd_NCMItem = @Cd_NCMItem")
        SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
        SQL.AppendLine("       And Cd_NCMSubItem = @Cd_NCMSubItem")
        SQL.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")
        Return SQL.ToString
    End Function


#End Region

#Region "Métodos SQL de operações do PAF"

    ''' <summary>
    ''' Montar o SQL de UpDate para o Checksum de um registro em especifico
    ''' </summary>
    ''' <remarks>Usado para montar de forma generica as consultas</remarks>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("Update NCMSubItem")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_NCM")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_NCMSubItem)")
        ' All five key parts are compared, so only the checksum of the row with that key is
        ' rewritten.
        SQL.AppendLine("WHERE  Cd_NCMCapitulo = @Cd_NCMCapitulo")
        SQL.AppendLine("       And Cd_NCMItem = @Cd_NCMItem")
        SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
        SQL.AppendLine("       And Cd_NCMSubItem = @Cd_NCMSubItem")
        SQL.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Montar o SQL de UpDate para o Checksum da tabela
    ''' </summary>
    ''' <remarks>Usado para montar de forma generica as consultas</remarks>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        ' The CheckSumTabela row is picked by the literal table name, so renaming the table also
        ' means changing this literal. The value written is the row count of NCMSubItem.
        Dim SQL As New StringBuilder
        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM NCMSubItem)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'NCMSubItem'")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Montar o SQL de Select que retorna a diferença do Checksum da tabela
    ''' </summary>
    ''' <returns>Uma string contendo o comando SQL</returns>
    ''' <remarks>Usado para montar de forma generica a cláusula de seleção a diferença do checksum da tabela</remarks>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New StringBuilder
        ' The result is the current row count minus the count stored for this table. 120 rows
        ' against a stored 118 gives 2, and 0 means the count matches the last stored value.
        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'NCMSubItem') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   NCMSubItem")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Montar o SQL de Select que retorna a diferença do Checksum de um registro
    ''' </summary>
    ''' <returns>Uma string contendo o comando SQL</returns>
    ''' <remarks>Usado para montar de forma generica a cláusula de seleção a diferença do checksum da tabela</remarks>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - BINARY_CHECKSUM('na67ca',Ds_NCM")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_NCMSubItem)")
        SQL.AppendLine("FROM   NCMSubItem")
        SQL.AppendLine("WHERE  Cd_NCMCapitulo = @Cd_NCMCapitulo")
        SQL.AppendLine("       And Cd_NCMItem = @Cd_NCMItem")
        SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
        SQL.AppendLine("       And Cd_NCMSubItem = @Cd_NCMSubItem")
        SQL.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")
        Return SQL.ToString
    End Function

#End Region

#End Region

End Class
