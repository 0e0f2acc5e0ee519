' Builds SQL text for the MenuTWC table, whose rows are keyed by Cd_MenuTWC together with
' Cd_PessoaUsuaria and carry a text field and active and synchronized flags. The selects read With
' (NoLock) and add conditions only for arguments that differ from their "no filter" value: 0 for
' the keys and -1 for IcAtivo. The insert, update and delete work on one key pair through
' underscore-named parameters. Every method is Shared and only returns text for the caller to run.
Imports BriviLio.Valor.Comum
Imports System.Text

Friend Class MenuTWCDALSQL

#Region "CarregarComboBox"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQLCommand As New System.Text.StringBuilder

        Return SQLCommand.ToString

    End Function
#End Region

#Region "Consultar"

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdMenuTWC As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional IcAtivo As Integer = -1) As String

        '-->Declara a Query
        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("SELECT ")
        'Fim Carrega os atributos do objeto
        SQLCommand.AppendLine("       MenuTWC.Cd_MenuTWC,")
        SQLCommand.AppendLine("       MenuTWC.Cd_PessoaUsuaria,")
        SQLCommand.AppendLine("       MenuTWC.Ds_CamposMenuTWC,")
        SQLCommand.AppendLine("       MenuTWC.Ic_Ativo,")
        SQLCommand.AppendLine("       MenuTWC.Ic_Sincronizado,")

        SQLCommand.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        '-->Declara a FROM
        SQLCommand.AppendLine("FROM   MenuTWC  With (NoLock)")

        Dim AddAnd As Boolean
        If Not CdMenuTWC = 0 Then
            If Not AddAnd Then
                SQLCommand.AppendLine("WHERE    ")
                AddAnd = True
            Else
                SQLCommand.AppendLine("         And ")
            End If
            SQLCommand.AppendLine("MenuTWC.Cd_MenuTWC=@CdMenuTWC")
        End If

        If Not CdPessoaUsuaria = 0 Then
            If Not AddAnd Then
                SQLCommand.AppendLine("WHERE    ")
                AddAnd = True
            Else
                SQLCommand.AppendLine("         And ")
            End If
            SQLCommand.AppendLine("MenuTWC.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' Only -1 means "no filter", so both 0 and 1 add the Ic_Ativo condition.
        If Not IcAtivo = -1 Then
            If Not AddAnd Then
                SQLCommand.AppendLine("WHERE    ")
                AddAnd = True
            Else
                SQLCommand.AppendLine("         And ")
            End If
            SQLCommand.AppendLine("MenuTWC.Ic_Ativo=@IcAtivo")
        End If

        Return SQLCommand.ToString
    End Function

    ''' <summary>
    ''' Builds the same key filters as _consultarSQLSelect but has no Ic_Ativo condition. The ByRef
    ''' arguments are only read, never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdMenuTWC As Int32, ByRef CdPessoaUsuaria As Int32) As String

        '-->Declara a Query
        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("SELECT ")
        'Fim Carrega os atributos do objeto
        SQLCommand.AppendLine("       MenuTWC.Cd_MenuTWC,")
        SQLCommand.AppendLine("       MenuTWC.Cd_PessoaUsuaria,")
        SQLCommand.AppendLine("       MenuTWC.Ds_CamposMenuTWC,")
        SQLCommand.AppendLine("       MenuTWC.Ic_Ativo,")
        SQLCommand.AppendLine("       MenuTWC.Ic_Sincronizado,")
        SQLCommand.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        '-->Declara a FROM
        SQLCommand.AppendLine("FROM   MenuTWC With (NoLock)")

        Dim AddAnd As Boolean
        If Not CdMenuTWC = 0 Then
            If Not AddAnd Then
                SQLCommand.AppendLine("WHERE    ")
                AddAnd = True
            Else
                SQLCommand.AppendLine("         And ")
            End If
            SQLCommand.AppendLine("MenuTWC.Cd_MenuTWC=@CdMenuTWC")
        End If

        If Not CdPessoaUsuaria = 0 Then
            If Not AddAnd Then
                SQLCommand.AppendLine("WHERE    ")
                AddAnd = True
            Else
                SQLCommand.AppendLine("         And ")
            End If
            SQLCommand.AppendLine("MenuTWC.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQLCommand.ToString
    End Function

    ''' <summary>
    ''' Same filters as _obterSQLSelect, but the checksum column is left out and the list ends at
    ''' Ic_Sincronizado.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdMenuTWC As Int32, ByRef CdPessoaUsuaria As Int32) As String

        '-->Declara a Query
        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("SELECT ")
        'Fim Carrega os atributos do objeto
        SQLCommand.AppendLine("       MenuTWC.Cd_MenuTWC,")
        SQLCommand.AppendLine("       MenuTWC.Cd_PessoaUsuaria,")
        SQLCommand.AppendLine("       MenuTWC.Ds_CamposMenuTWC,")
        SQLCommand.AppendLine("       MenuTWC.Ic_Ativo,")
        SQLCommand.AppendLine("       MenuTWC.Ic_Sincronizado")
        '-->Declara a FROM
        SQLCommand.AppendLine("FROM   MenuTWC With (NoLock)")

        Dim AddAnd As Boolean
        If Not CdMenuTWC = 0 Then
            If Not AddAnd Then
                SQLCommand.AppendLine("WHERE    ")
                AddAnd = True
            Else
                SQLCommand.AppendLine("         And ")
            End If
            SQLCommand.AppendLine("MenuTWC.Cd_MenuTWC=@CdMenuTWC")
        End If

        If Not CdPessoaUsuaria = 0 Then
            If Not AddAnd Then
                SQLCommand.AppendLine("WHERE    ")
                AddAnd = True
            Else
                SQLCommand.AppendLine("         And ")
            End If
            SQLCommand.AppendLine("MenuTWC.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQLCommand.ToString
    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) for the matching rows. This is the same value the full
    ''' selects return as No_CheckSum, so the two can be compared for an unchanged row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdMenuTWC As Int32, ByRef CdPessoaUsuaria As Int32) As String

        '-->Declara a Query
        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("SELECT ")
        'Fim Carrega os atributos do objeto
        SQLCommand.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        '-->Declara a FROM
        SQLCommand.AppendLine("FROM   MenuTWC  With (NoLock)")

        Dim AddAnd As Boolean
        If Not CdMenuTWC = 0 Then
            If Not AddAnd Then
                SQLCommand.AppendLine("WHERE    ")
                AddAnd = True
            Else
                SQLCommand.AppendLine("         And ")
            End If
            SQLCommand.AppendLine("MenuTWC.Cd_MenuTWC=@CdMenuTWC")
        End If

        If Not CdPessoaUsuaria = 0 Then
            If Not AddAnd Then
                SQLCommand.AppendLine("WHERE    ")
                AddAnd = True
            Else
                SQLCommand.AppendLine("         And ")
            End If
            SQLCommand.AppendLine("MenuTWC.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQLCommand.ToString
    End Function

#End Region

#Region "Inserir"

    Friend Shared Function _consultarSQLInsert() As String

        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("INSERT INTO MenuTWC")
        SQLCommand.AppendLine("           (Cd_MenuTWC")
        SQLCommand.AppendLine("           ,Cd_PessoaUsuaria")
        SQLCommand.AppendLine("           ,Ds_CamposMenuTWC")
        SQLCommand.AppendLine("           ,Ic_Ativo")
        SQLCommand.AppendLine("           ,Ic_Sincronizado)")
        SQLCommand.AppendLine("VALUES")
        SQLCommand.AppendLine("           (@Cd_MenuTWC")
        SQLCommand.AppendLine("           ,@Cd_PessoaUsuaria")
        SQLCommand.AppendLine("           ,@Ds_CamposMenuTWC")
        SQLCommand.AppendLine("           ,@Ic_Ativo")
        SQLCommand.AppendLine("           ,@Ic_Sincronizado)")

        Return SQLCommand.ToString

    End Function

#End Region

#Region "Atualizar"

    ''' <summary>
    ''' The keys appear only in the WHERE clause, so this statement changes the text and the two
    ''' flags but never a row's identity. If no row matches both keys, nothing is updated.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("Update MenuTWC")
        SQLCommand.AppendLine("SET    Ds_CamposMenuTWC = @Ds_CamposMenuTWC")
        SQLCommand.AppendLine("      ,Ic_Ativo = @Ic_Ativo")
        SQLCommand.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQLCommand.AppendLine("WHERE  Cd_MenuTWC = @Cd_MenuTWC")
        SQLCommand.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQLCommand.ToString

    End Function

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Removes only the row that matches both keys, and binds the same underscore-named parameters
    ''' as the update.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("DELETE ")
        SQLCommand.AppendLine("FROM   MenuTWC")
        SQLCommand.AppendLine("WHERE  Cd_MenuTWC = @Cd_MenuTWC")
        SQLCommand.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQLCommand.ToString

    End Function

#End Region

End Class
