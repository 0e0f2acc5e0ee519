Imports System.Text
Imports System.String

''' <summary>
''' Builds SQL text only for the links between NCM subpositions and CEST codes. All @ parameters are
''' bound by the caller.
''' </summary>
Class NCMSubPosicaoCESTDALSQL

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
    ''' Montar o objeto(SQL) de Select para a tabela NCMSubPosicaoCEST
    ''' </summary>
    ''' <returns>Uma string contendo o comando SQL</returns>
    ''' <remarks>Usado para montar de forma generica as consultas</remarks>
    Friend Shared Function _consultarSQLSelect(Optional CdCEST As String = "", Optional CdNCMCapitulo As Integer = -1, Optional CdNCMPosicao As Integer = -1, Optional CdNCMSubPosicao As Integer = -1
                                               ) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       NCMSubPosicaoCEST.Cd_CEST,")
        SQL.AppendLine("       NCMSubPosicaoCEST.Cd_NCMCapitulo,")
        SQL.AppendLine("       NCMSubPosicaoCEST.Cd_NCMPosicao,")
        SQL.AppendLine("       NCMSubPosicaoCEST.Cd_NCMSubPosicao,")
        SQL.AppendLine("       NCMSubPosicaoCEST.Ic_Sincronizado,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   NCMSubPosicaoCEST")

        ' The first active filter writes WHERE and later ones write And, with Cd_CEST tested first
        ' when present. With no filters every link is returned.
        Dim bNovoWhere As Boolean
        ' Cd_CEST is text. Empty or blank skips it, and Nothing throws NullReferenceException at
        ' Trim. Any other value is a Like pattern against the upper-cased column, so "28%" selects
        ' every CEST code starting with 28.
        If CdCEST.Trim <> "" Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(NCMSubPosicaoCEST.Cd_CEST) Like @CdCEST")
        End If
        ' -1 drops this condition, so a code of -1 cannot be searched for.
        If CdNCMCapitulo <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubPosicaoCEST.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If
        If CdNCMPosicao <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubPosicaoCEST.Cd_NCMPosicao=@CdNCMPosicao")
        End If
        If CdNCMSubPosicao <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubPosicaoCEST.Cd_NCMSubPosicao=@CdNCMSubPosicao")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Montar o objeto(SQL) de Select para a tabela NCMSubPosicaoCEST
    ''' </summary>
    ''' <returns>Uma string contendo o comando SQL</returns>
    ''' <remarks>Usado para montar de forma generica as consultas</remarks>
    Friend Shared Function _obterSQLSelect(ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       NCMSubPosicaoCEST.Cd_CEST,")
        SQL.AppendLine("       NCMSubPosicaoCEST.Cd_NCMCapitulo,")
        SQL.AppendLine("       NCMSubPosicaoCEST.Cd_NCMPosicao,")
        SQL.AppendLine("       NCMSubPosicaoCEST.Cd_NCMSubPosicao,")
        SQL.AppendLine("       NCMSubPosicaoCEST.Ic_Sincronizado,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   NCMSubPosicaoCEST")

        Dim bNovoWhere As Boolean
        If CdCEST.Trim <> "" Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(NCMSubPosicaoCEST.Cd_CEST) Like @CdCEST")
        End If
        If CdNCMCapitulo <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubPosicaoCEST.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If
        If CdNCMPosicao <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubPosicaoCEST.Cd_NCMPosicao=@CdNCMPosicao")
        End If
        If CdNCMSubPosicao <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubPosicaoCEST.Cd_NCMSubPosicao=@CdNCMSubPosicao")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Montar o objeto(SQL) de existe para a tabela NCMSubPosicaoCEST
    ''' </summary>
    ''' <returns>Uma string contendo o comando SQL</returns>
    ''' <remarks>Usado para montar de forma generica as consultas</remarks>
    Friend Shared Function _existeSQLSelect(ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       NCMSubPosicaoCEST.Cd_CEST,")
        SQL.AppendLine("       NCMSubPosicaoCEST.Cd_NCMCapitulo,")
        SQL.AppendLine("       NCMSubPosicaoCEST.Cd_NCMPosicao,")
        SQL.AppendLine("       NCMSubPosicaoCEST.Cd_NCMSubPosicao,")
        SQL.AppendLine("       NCMSubPosicaoCEST.Ic_Sincronizado")
        SQL.AppendLine("FROM   NCMSubPosicaoCEST")

        Dim bNovoWhere As Boolean
        If CdCEST.Trim <> "" Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(NCMSubPosicaoCEST.Cd_CEST) Like @CdCEST")
        End If
        If CdNCMCapitulo <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubPosicaoCEST.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If
        If CdNCMPosicao <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubPosicaoCEST.Cd_NCMPosicao=@CdNCMPosicao")
        End If
        If CdNCMSubPosicao <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubPosicaoCEST.Cd_NCMSubPosicao=@CdNCMSubPosicao")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Montar o objeto(SQL) de Select para a tabela NCMSubPosicaoCEST tendo como retorno apenas o Checksum
    ''' </summary>
    ''' <param name="CdCEST">Tipo String contendo o valor a ser utilizado no predicado WHERE (Ex.: CdCEST = @CdCEST). o Valor vazio desconsidera este parametro do WHERE.</param>
    ''' <param name="CdNCMCapitulo">Tipo Integer contendo o valor a ser utilizado no predicado WHERE (Ex.: CdNCMCapitulo = @CdNCMCapitulo). o Valor -1 desconsidera este parametro do WHERE.</param>
    ''' <param name="CdNCMPosicao">Tipo Integer contendo o valor a ser utilizado no predicado WHERE (Ex.: CdNCMPosicao = @CdNCMPosicao). o Valor -1 desconsidera este parametro do WHERE.</param>
    ''' <param name="CdNCMSubPosicao">Tipo Integer contendo o valor a ser utilizado no predicado WHERE (Ex.: CdNCMSubPosicao = @CdNCMSubPosicao). o Valor -1 desconsidera este parametro do WHERE.</param>
    ''' <returns>Uma string contendo o comando SQL</returns>
    ''' <remarks>Padrão utilizado para montar de forma generica as consultas visando evitar de desenvolver um codigo para cada banco em especifico. Ao executar o SQL contendo parametros deve-se preencher todos indepedententemente de ser utilizado ou não na montagem do predicado WHERE.</remarks>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   NCMSubPosicaoCEST")

        Dim bNovoWhere As Boolean
        If CdCEST.Trim <> "" Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(NCMSubPosicaoCEST.Cd_CEST) Like @CdCEST")
        End If
        If CdNCMCapitulo <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubPosicaoCEST.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If
        If CdNCMPosicao <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubPosicaoCEST.Cd_NCMPosicao=@CdNCMPosicao")
        End If
        If CdNCMSubPosicao <> -1 Then
            If bNovoWhere = False Then
                SQL.AppendLine("WHERE    ")
                bNovoWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("NCMSubPosicaoCEST.Cd_NCMSubPosicao=@CdNCMSubPosicao")
        End If
        Return SQL.ToString
    End Function

#End Region

#Region "Métodos SQL de inserção"

    ''' <summary>
    ''' Montar o objeto(SQL) de Insert para a tabela NCMSubPosicaoCEST
    ''' </summary>
    ''' <returns>Uma string contendo o comando SQL</returns>
    ''' <remarks>Usado para montar de forma generica a cláusula de inserção do objeto</remarks>
    Friend Shared Function _consultarSQLInsert() As String
        ' Cd_CEST and the three NCM codes together form the key that update and delete compare.
        ' These parameters are underscored, unlike the select filters such as @CdCEST.
        Dim SQL As New StringBuilder
        SQL.AppendLine("INSERT INTO NCMSubPosicaoCEST")
        SQL.AppendLine("           (Cd_CEST")
        SQL.AppendLine("           ,Cd_NCMCapitulo")
        SQL.AppendLine("           ,Cd_NCMPosicao")
        SQL.AppendLine("           ,Cd_NCMSubPosicao")
        SQL.AppendLine("           ,Ic_Sincronizado)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_CEST")
        SQL.AppendLine("           ,@Cd_NCMCapitulo")
        SQL.AppendLine("           ,@Cd_NCMPosicao")
        SQL.AppendLine("           ,@Cd_NCMSubPosicao")
        SQL.AppendLine("           ,@Ic_Sincronizado)")
        Return SQL.ToString
    End Function

#End Region

#Region "Métodos SQL de atualização"

    ''' <summary>
    ''' Montar o objeto(SQL) de Update para a tabela NCMSubPosicaoCEST
    ''' </summary>
    ''' <returns>Uma string contendo o comando SQL</returns>
    ''' <remarks>Usado para montar de forma generica a cláusula de atualização do objeto</remarks>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Ic_Sincronizado is the only non-key column, so it is the only value this update can
        ' change. Moving a link to other codes takes a delete and an insert.
        Dim SQL As New StringBuilder
        SQL.AppendLine("Update NCMSubPosicaoCEST")
        SQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        ' Cd_CEST is compared with = here, not Like, so the value must be the exact stored code,
        ' case included.
        SQL.AppendLine("WHERE  Cd_CEST = @Cd_CEST")
        SQL.AppendLine("       And Cd_NCMCapitulo = @Cd_NCMCapitulo")
        SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
        SQL.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")
        Return SQL.ToString
    End Function

#End Region

#Region "Métodos SQL de exclusão"

    ''' <summary>
    ''' Montar o objeto(SQL) de Delete para a tabela NCMSubPosicaoCEST
    ''' </summary>
    ''' <returns>Uma string contendo o comando SQL</returns>
    ''' <remarks>Usado para montar de forma generica a cláusula de exclusão do objeto</remarks>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   NCMSubPosicaoCEST")
        ' Removes only links matching all four key parts exactly, with Cd_CEST compared by =
        ' rather than Like.
        SQL.AppendLine("WHERE  Cd_CEST = @Cd_CEST")
        SQL.AppendLine("       And Cd_NCMCapitulo = @Cd_NCMCapitulo")
        SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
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
        SQL.AppendLine("Update NCMSubPosicaoCEST")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        ' The full four-part key is compared, so only that link's checksum is rewritten.
        SQL.AppendLine("WHERE  Cd_CEST = @Cd_CEST")
        SQL.AppendLine("       And Cd_NCMCapitulo = @Cd_NCMCapitulo")
        SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
        SQL.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Montar o SQL de UpDate para o Checksum da tabela
    ''' </summary>
    ''' <remarks>Usado para montar de forma generica as consultas</remarks>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New StringBuilder
        ' The CheckSumTabela row is picked by the literal 'NCMSubPosicaoCEST'. The value written
        ' is the row count of the table.
        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM NCMSubPosicaoCEST)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'NCMSubPosicaoCEST'")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Montar o SQL de Select que retorna a diferença do Checksum da tabela
    ''' </summary>
    ''' <returns>Uma string contendo o comando SQL</returns>
    ''' <remarks>Usado para montar de forma generica a cláusula de seleção a diferença do checksum da tabela</remarks>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New StringBuilder
        ' The current row count minus the stored count. 45 links against a stored 45 gives 0, and
        ' one delete made without refreshing the stored count gives -1.
        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'NCMSubPosicaoCEST') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   NCMSubPosicaoCEST")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Montar o SQL de Select que retorna a diferença do Checksum de um registro
    ''' </summary>
    ''' <returns>Uma string contendo o comando SQL</returns>
    ''' <remarks>Usado para montar de forma generica a cláusula de seleção a diferença do checksum da tabela</remarks>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        SQL.AppendLine("WHERE  Cd_CEST = @Cd_CEST")
        SQL.AppendLine("       And Cd_NCMCapitulo = @Cd_NCMCapitulo")
        SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
        SQL.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")
        Return SQL.ToString
    End Function

#End Region

#End Region

End Class
