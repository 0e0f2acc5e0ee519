#If doi_VBNET Then
Partial Friend Class RecebimentoPorCaixaDALSQL
#Else
Friend Class RecebimentoPorCaixaDALSQL
#End If

#Region "Consultar"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim vStringBuilder As New System.Text.StringBuilder

        Return vStringBuilder.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Int32 = 0, Optional NoLancamentoCaixaGeral As Int32 = 0, Optional NoRecebimento As Int32 = 0) As String

        Dim vStringBuilder As New System.Text.StringBuilder
        Dim iniciouWhere As Boolean

        vStringBuilder.AppendLine("SELECT ")
        vStringBuilder.AppendLine("       RecebimentoPorCaixa.Cd_PessoaUsuaria,")
        vStringBuilder.AppendLine("       RecebimentoPorCaixa.Ic_Sincronizado,")
        vStringBuilder.AppendLine("       RecebimentoPorCaixa.No_LancamentoCaixaGeral,")
        vStringBuilder.AppendLine("       RecebimentoPorCaixa.No_Recebimento,")
        vStringBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        vStringBuilder.AppendLine("FROM   RecebimentoPorCaixa")

        If CdPessoaUsuaria <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPorCaixa.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If NoLancamentoCaixaGeral <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPorCaixa.No_LancamentoCaixaGeral=@NoLancamentoCaixaGeral")

        End If

        If NoRecebimento <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPorCaixa.No_Recebimento=@NoRecebimento")

        End If

        Return vStringBuilder.ToString

    End Function

    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, _
                                           ByRef NoLancamentoCaixaGeral As Int32, _
                                           ByRef NoRecebimento As Int32) As String

        Dim vStringBuilder As New System.Text.StringBuilder
        Dim iniciouWhere As Boolean

        vStringBuilder.AppendLine("SELECT ")
        vStringBuilder.AppendLine("       RecebimentoPorCaixa.Cd_PessoaUsuaria,")
        vStringBuilder.AppendLine("       RecebimentoPorCaixa.Ic_Sincronizado,")
        vStringBuilder.AppendLine("       RecebimentoPorCaixa.No_LancamentoCaixaGeral,")
        vStringBuilder.AppendLine("       RecebimentoPorCaixa.No_Recebimento,")
        vStringBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        vStringBuilder.AppendLine("FROM   RecebimentoPorCaixa")

        If CdPessoaUsuaria <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPorCaixa.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If NoLancamentoCaixaGeral <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPorCaixa.No_LancamentoCaixaGeral=@NoLancamentoCaixaGeral")

        End If

        If NoRecebimento <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPorCaixa.No_Recebimento=@NoRecebimento")

        End If

        Return vStringBuilder.ToString

    End Function

    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, _
                                            ByRef NoLancamentoCaixaGeral As Int32, _
                                            ByRef NoRecebimento As Int32) As String

        Dim vStringBuilder As New System.Text.StringBuilder
        Dim iniciouWhere As Boolean

        vStringBuilder.AppendLine("SELECT ")
        vStringBuilder.AppendLine("       RecebimentoPorCaixa.Cd_PessoaUsuaria,")
        vStringBuilder.AppendLine("       RecebimentoPorCaixa.Ic_Sincronizado,")
        vStringBuilder.AppendLine("       RecebimentoPorCaixa.No_LancamentoCaixaGeral,")
        vStringBuilder.AppendLine("       RecebimentoPorCaixa.No_Recebimento")
        vStringBuilder.AppendLine("FROM   RecebimentoPorCaixa")

        If CdPessoaUsuaria <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPorCaixa.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If NoLancamentoCaixaGeral <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPorCaixa.No_LancamentoCaixaGeral=@NoLancamentoCaixaGeral")

        End If

        If NoRecebimento <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPorCaixa.No_Recebimento=@NoRecebimento")

        End If

        Return vStringBuilder.ToString

    End Function

    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, _
                                                     ByRef NoLancamentoCaixaGeral As Int32, _
                                                     ByRef NoRecebimento As Int32) As String

        Dim vStringBuilder As New System.Text.StringBuilder
        Dim iniciouWhere As Boolean

        vStringBuilder.AppendLine("SELECT ")
        vStringBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        vStringBuilder.AppendLine("FROM   RecebimentoPorCaixa")

        If CdPessoaUsuaria <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPorCaixa.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If NoLancamentoCaixaGeral <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPorCaixa.No_LancamentoCaixaGeral=@NoLancamentoCaixaGeral")

        End If

        If NoRecebimento <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPorCaixa.No_Recebimento=@NoRecebimento")

        End If

        Return vStringBuilder.ToString

    End Function

#End Region

#Region "Incluir"

    Friend Shared Function _consultarSQLInsert() As String

        Dim vStringBuilder As New System.Text.StringBuilder

        vStringBuilder.AppendLine("INSERT INTO RecebimentoPorCaixa")
        vStringBuilder.AppendLine("           (Cd_PessoaUsuaria")
        vStringBuilder.AppendLine("           ,Ic_Sincronizado")
        vStringBuilder.AppendLine("           ,No_LancamentoCaixaGeral")
        vStringBuilder.AppendLine("           ,No_Recebimento)")
        vStringBuilder.AppendLine("VALUES")
        vStringBuilder.AppendLine("           (@Cd_PessoaUsuaria")
        vStringBuilder.AppendLine("           ,@Ic_Sincronizado")
        vStringBuilder.AppendLine("           ,@No_LancamentoCaixaGeral")
        vStringBuilder.AppendLine("           ,@No_Recebimento)")

        Return vStringBuilder.ToString

    End Function

#End Region

#Region "Alterar"

    Friend Shared Function _consultarSQLUpdate() As String

        Dim vStringBuilder As New System.Text.StringBuilder

        vStringBuilder.AppendLine("Update RecebimentoPorCaixa")
        vStringBuilder.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        vStringBuilder.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        vStringBuilder.AppendLine("       And No_LancamentoCaixaGeral = @No_LancamentoCaixaGeral")
        vStringBuilder.AppendLine("       And No_Recebimento = @No_Recebimento")

        Return vStringBuilder.ToString

    End Function

#End Region

#Region "Deletar"

    Friend Shared Function _consultarSQLDelete() As String

        Dim vStringBuilder As New System.Text.StringBuilder

        vStringBuilder.AppendLine("DELETE ")
        vStringBuilder.AppendLine("FROM   RecebimentoPorCaixa")
        vStringBuilder.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        vStringBuilder.AppendLine("       And No_LancamentoCaixaGeral = @No_LancamentoCaixaGeral")
        vStringBuilder.AppendLine("       And No_Recebimento = @No_Recebimento")

        Return vStringBuilder.ToString

    End Function

#End Region

#Region "CheckSumPAF"

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim vStringBuilder As New System.Text.StringBuilder

        vStringBuilder.AppendLine("Update RecebimentoPorCaixa")
        vStringBuilder.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca', Ic_Sincronizado)")
        vStringBuilder.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        vStringBuilder.AppendLine("       And No_LancamentoCaixaGeral = @No_LancamentoCaixaGeral")
        vStringBuilder.AppendLine("       And No_Recebimento = @No_Recebimento")

        Return vStringBuilder.ToString

    End Function

    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim vStringBuilder As New System.Text.StringBuilder

        vStringBuilder.AppendLine("UPDATE CheckSumTabela")
        vStringBuilder.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM RecebimentoPorCaixa)")
        vStringBuilder.AppendLine("WHERE  Nm_Tabela = 'RecebimentoPorCaixa'")

        Return vStringBuilder.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim vStringBuilder As New System.Text.StringBuilder

        vStringBuilder.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        vStringBuilder.AppendLine("                             FROM   CheckSumTabela")
        vStringBuilder.AppendLine("                            WHERE  Nm_Tabela = 'RecebimentoPorCaixa') As Qt_DiferencaCheckSum")
        vStringBuilder.AppendLine("FROM RecebimentoPorCaixa")

        Return vStringBuilder.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim vStringBuilder As New System.Text.StringBuilder

        vStringBuilder.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca', Ic_Sincronizado)")
        vStringBuilder.AppendLine("FROM   RecebimentoPorCaixa")
        vStringBuilder.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        vStringBuilder.AppendLine("       And No_LancamentoCaixaGeral = @No_LancamentoCaixaGeral")
        vStringBuilder.AppendLine("       And No_Recebimento = @No_Recebimento")

        Return vStringBuilder.ToString

    End Function

#End Region

End Class
