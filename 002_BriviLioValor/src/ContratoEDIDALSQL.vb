' Builds parameterized SQL Server command text for the ContratoEDI table, whose rows are addressed
' by the three codes Cd_AdministradoraCartaoEDI, Cd_BandeiraCartaoEDI and Cd_PessoaUsuaria. The
' select builders share one pattern: a fixed column list, then optional conditions, each appended
' only when its argument differs from a sentinel. A Boolean flag decides whether a condition opens
' the WHERE clause or joins the previous one with And. No method here runs a command or binds a
' value, so the caller must add parameters whose names match the placeholders. The selects use
' names without underscores, such as @CdAdministradoraCartaoEDI, while insert, update and delete
' use underscored ones, such as @Cd_AdministradoraCartaoEDI.
Imports System.Text
''' <summary>
''' Holds only Shared functions and no fields, so each call builds and returns a new string from its
''' own StringBuilder.
''' </summary>
Friend Class ContratoEDIDALSQL
    '
    ' - FUNÇÕES:
    '       consultarSQLSelectIdentificador: Retorna instrução SQL que consulta o IDENTIFICADOR de uma coleção
    '       consultarSQLSelect: Retorna instrução SQL que consulta o Objeto dto
    '       consultarSQLInsert: Retorna instrução SQL que insere o Objeto dto
    '       consultarSQLUpdate: Retorna instrução SQL que faz update do Objeto dto
    '       consultarSQLDelete: Retorna instrução SQL que apaga o Objeto dto
    '

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        '
        ' - DESCRIÇÃO: Retorna Instrução SQL que consulta o Identificador Interno do Objeto Dto 
        '
        ' - RETORNO: A instrução SQL
        '

        Dim sql As New StringBuilder

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Builds the collection query. Zero for the administradora or pessoa codes and -1 for the
    ''' bandeira code mean no filter on that column, so a bandeira code of 0 is still applied as a
    ''' filter. With every argument left at its default, the query has no WHERE and returns every
    ''' row.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdAdministradoraCartaoEDI As Integer = 0, Optional ByVal CdBandeiraCartaoEDI As Integer = -1, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtInicioUtilizacaoEDIInicial As Date = #00:00:00#, Optional ByVal DtInicioUtilizacaoEDIFinal As Date = #00:00:00#) As String
        '
        '- DESCRIÇÃO: Retorna Instrução SQL que Consulta a Coleção de Objsto ContratoEDIDTO
        '
        '
        Dim sql As New StringBuilder
        ' Starts False. Whichever condition is written first sets it True, so a single WHERE is
        ' emitted and each later condition is prefixed with And.
        Dim clausulaWhere As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ContratoEDI.Cd_PessoaUsuaria,")
        sql.AppendLine("       ContratoEDI.Cd_AdministradoraCartaoEDI,")
        sql.AppendLine("       ContratoEDI.Cd_BandeiraCartaoEDI,")
        sql.AppendLine("       ContratoEDI.Dt_InicioUtilizacaoEDI,")
        sql.AppendLine("       ContratoEDI.Ic_Sincronizado,")
        sql.AppendLine("       ContratoEDI.Tx_Administracao,")
        ' BINARY_CHECKSUM(*) computes one checksum over all columns of the row and returns it as
        ' No_CheckSum. Two copies of a row with equal contents yield the same value.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ContratoEDI")

        ' Example: administradora 5, bandeira -1, pessoa 7 and default dates produce WHERE, then
        ' the administradora condition, then And, then the pessoa condition. The bandeira block is
        ' skipped because -1 is its sentinel.
        If CdAdministradoraCartaoEDI <> 0 Then

            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")

                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ContratoEDI.Cd_AdministradoraCartaoEDI=@CdAdministradoraCartaoEDI")

        End If

        If CdBandeiraCartaoEDI <> -1 Then

            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")

                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ContratoEDI.Cd_BandeiraCartaoEDI=@CdBandeiraCartaoEDI")

        End If

        If CdPessoaUsuaria <> 0 Then

            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")

                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ContratoEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        ' The date range is applied only when both bounds differ from #00:00:00#, the default Date
        ' value. If just one bound is supplied, no date condition is added at all. Between
        ' includes both ends.
        If DtInicioUtilizacaoEDIInicial <> #00:00:00# And DtInicioUtilizacaoEDIFinal <> #00:00:00# Then

            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")

                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ContratoEDI.Dt_InicioUtilizacaoEDI Between @DtInicioUtilizacaoEDIInicial AND @DtInicioUtilizacaoEDIFinal")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Uses the same columns and sentinel rules as _consultarSQLSelect but without the date range.
    ''' The ByRef arguments are only read and nothing is written back. If a caller passes 0 or -1
    ''' for a key part, that condition is dropped and the query can return several rows.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdAdministradoraCartaoEDI As Integer, ByRef CdBandeiraCartaoEDI As Integer, ByRef CdPessoaUsuaria As Integer) As String
        '
        '- DESCRIÇÃO: Retorna Instrução SQL que Consulta o Objeto ContratoEDIDTO
        '
        '
        Dim sql As New StringBuilder
        Dim clausulaWhere As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ContratoEDI.Cd_PessoaUsuaria,")
        sql.AppendLine("       ContratoEDI.Cd_AdministradoraCartaoEDI,")
        sql.AppendLine("       ContratoEDI.Cd_BandeiraCartaoEDI,")
        sql.AppendLine("       ContratoEDI.Dt_InicioUtilizacaoEDI,")
        sql.AppendLine("       ContratoEDI.Ic_Sincronizado,")
        sql.AppendLine("       ContratoEDI.Tx_Administracao,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ContratoEDI")

        If CdAdministradoraCartaoEDI <> 0 Then

            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")

                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ContratoEDI.Cd_AdministradoraCartaoEDI=@CdAdministradoraCartaoEDI")

        End If

        If CdBandeiraCartaoEDI <> -1 Then

            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")

                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ContratoEDI.Cd_BandeiraCartaoEDI=@CdBandeiraCartaoEDI")

        End If

        If CdPessoaUsuaria <> 0 Then

            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")

                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ContratoEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Builds the same filtered query as _obterSQLSelect but leaves out the BINARY_CHECKSUM column,
    ''' so the result carries only the table's own six fields.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdAdministradoraCartaoEDI As Integer, ByRef CdBandeiraCartaoEDI As Integer, ByRef CdPessoaUsuaria As Integer) As String
        '
        '- DESCRIÇÃO: Retorna Instrução SQL que Consulta a Coleção de Objsto ContratoEDIDTO
        '
        '
        Dim sql As New StringBuilder
        Dim clausulaWhere As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ContratoEDI.Cd_PessoaUsuaria,")
        sql.AppendLine("       ContratoEDI.Cd_AdministradoraCartaoEDI,")
        sql.AppendLine("       ContratoEDI.Cd_BandeiraCartaoEDI,")
        sql.AppendLine("       ContratoEDI.Dt_InicioUtilizacaoEDI,")
        sql.AppendLine("       ContratoEDI.Ic_Sincronizado,")
        ' This line has no trailing comma because it is the last column in the list. A column
        ' added below it needs a comma added here.
        sql.AppendLine("       ContratoEDI.Tx_Administracao")
        sql.AppendLine("FROM   ContratoEDI")

        If CdAdministradoraCartaoEDI <> 0 Then

            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")

                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ContratoEDI.Cd_AdministradoraCartaoEDI=@CdAdministradoraCartaoEDI")

        End If

        If CdBandeiraCartaoEDI <> -1 Then

            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")

                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ContratoEDI.Cd_BandeiraCartaoEDI=@CdBandeiraCartaoEDI")

        End If

        If CdPessoaUsuaria <> 0 Then

            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")

                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ContratoEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Selects only BINARY_CHECKSUM(*), giving one value per row that passes the same key sentinels
    ''' as the other selects. If all three keys are left at their sentinels, it returns a checksum
    ''' for every row in the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAdministradoraCartaoEDI As Integer, ByRef CdBandeiraCartaoEDI As Integer, ByRef CdPessoaUsuaria As Integer) As String
        '
        ' - DESCRIÇÃO: Retorna Instrução SQL que obtém o No_CheckSum de um banco com o objetivo de comparar tabelas pertencentes a bancos de dados distintos
        '
        '
        Dim sql As New StringBuilder
        Dim clausulaWhere As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ContratoEDI")

        If CdAdministradoraCartaoEDI <> 0 Then

            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")

                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ContratoEDI.Cd_AdministradoraCartaoEDI=@CdAdministradoraCartaoEDI")

        End If

        If CdBandeiraCartaoEDI <> -1 Then

            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")

                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ContratoEDI.Cd_BandeiraCartaoEDI=@CdBandeiraCartaoEDI")

        End If
        If CdPessoaUsuaria <> 0 Then

            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")

                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ContratoEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Inserts all six columns in a single row. The caller must bind every underscored parameter,
    ''' including the three key parts, because each one appears in the VALUES list.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        '
        '- DESCRIÇÃO: Retorna instrução SQL que insere o Objeto
        '
        ' - RETORNO: A instrução SQL
        '
        '
        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO ContratoEDI")
        sql.AppendLine("           (Cd_AdministradoraCartaoEDI")
        sql.AppendLine("           ,Cd_BandeiraCartaoEDI")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Dt_InicioUtilizacaoEDI")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Tx_Administracao)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_AdministradoraCartaoEDI")
        sql.AppendLine("           ,@Cd_BandeiraCartaoEDI")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Dt_InicioUtilizacaoEDI")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Tx_Administracao)")

        Return sql.ToString

    End Function
    ''' <summary>
    ''' Updates the three non-key columns of the row that matches all three key parts exactly.
    ''' Unlike in the selects, there is no sentinel here, so every key parameter must be bound. A
    ''' key that matches no row simply updates nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        '
        '- DESCRIÇÃO: Retorna instrução SQL que faz update do Objeto
        '
        ' - RETORNO: A instrução SQL
        '
        '
        Dim sql As New StringBuilder

        sql.AppendLine("Update ContratoEDI")
        sql.AppendLine("SET    Dt_InicioUtilizacaoEDI = @Dt_InicioUtilizacaoEDI")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Tx_Administracao = @Tx_Administracao")
        sql.AppendLine("WHERE  Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI")
        sql.AppendLine("       And Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Deletes by the full three-part key with exact equality, using the same underscored key
    ''' parameters as the update.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        '
        ' - DESCRIÇÃO: Retorna instrução SQL que apaga o Objeto
        '
        ' - RETORNO: A instrução SQL
        '
        '
        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ContratoEDI")
        sql.AppendLine("WHERE  Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI")
        sql.AppendLine("       And Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString
    End Function

End Class
