#If doi_VBNET Then
Partial Friend Class RecebimentoPeloECFDALSQL
#Else
Friend Class RecebimentoPeloECFDALSQL
#End If

#Region "Consultar"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim vStringBuilder As New System.Text.StringBuilder

        vStringBuilder.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        vStringBuilder.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        vStringBuilder.AppendLine("WHERE  Nm_Atributo = 'No_RecebimentoPeloECF'")
        vStringBuilder.AppendLine("UPDATE SequenciadorGeral ")
        vStringBuilder.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        vStringBuilder.AppendLine("WHERE  Nm_Atributo = 'No_RecebimentoPeloECF'")

        Return vStringBuilder.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Int32 = 0, Optional DtEmissao As Date = #12:00:00 AM#, Optional NoCOO As Int32 = 0, Optional NoImpressora As Byte = 0, Optional NoRecebimentoPeloECF As Int32 = 0) As String

        Dim vStringBuilder As New System.Text.StringBuilder
        Dim iniciouWhere As Boolean

        vStringBuilder.AppendLine("SELECT ")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.Cd_PessoaUsuaria,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.Dt_Emissao,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.No_COO,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.No_Impressora,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.No_RecebimentoPeloECF,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.Cd_TipoDocumentoECF,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.Cd_TipoRecebimentoECF,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.Dt_Movimento,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.No_ChecksumPAF,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.Ic_Sincronizado,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.No_Recebimento,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.Vl_Recebimento,")
        vStringBuilder.AppendLine("       TipoRecebimentoECF.Nm_TipoRecebimentoECF,")
        vStringBuilder.AppendLine("       TipoDocumentoECF.Nm_TipoDocumentoECF,")
        vStringBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        vStringBuilder.AppendLine("FROM   RecebimentoPeloECF")
        vStringBuilder.AppendLine("       INNER JOIN TipoRecebimentoECF On TipoRecebimentoECF.Cd_TipoRecebimentoECF = RecebimentoPeloECF.Cd_TipoRecebimentoECF")
        vStringBuilder.AppendLine("       INNER JOIN TipoDocumentoECF On TipoDocumentoECF.Cd_TipoDocumentoECF = RecebimentoPeloECF.Cd_TipoDocumentoECF")

        If CdPessoaUsuaria <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPeloECF.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If DtEmissao <> Nothing Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPeloECF.Dt_Emissao=@DtEmissao")

        End If

        If NoCOO <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPeloECF.No_COO=@NoCOO")

        End If

        If NoImpressora <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPeloECF.No_Impressora=@NoImpressora")

        End If

        If NoRecebimentoPeloECF <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPeloECF.No_RecebimentoPeloECF=@NoRecebimentoPeloECF")

        End If

        Return vStringBuilder.ToString

    End Function

    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, _
                                           ByRef DtEmissao As Date, _
                                           ByRef NoCOO As Int32, _
                                           ByRef NoImpressora As Byte, _
                                           ByRef NoRecebimentoPeloECF As Int32) As String

        Dim vStringBuilder As New System.Text.StringBuilder
        Dim iniciouWhere As Boolean

        vStringBuilder.AppendLine("SELECT ")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.Cd_PessoaUsuaria,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.Dt_Emissao,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.No_COO,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.No_Impressora,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.No_RecebimentoPeloECF,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.Cd_TipoDocumentoECF,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.Cd_TipoRecebimentoECF,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.Dt_Movimento,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.No_ChecksumPAF,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.Ic_Sincronizado,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.No_Recebimento,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.Vl_Recebimento,")
        vStringBuilder.AppendLine("       TipoRecebimentoECF.Nm_TipoRecebimentoECF,")
        vStringBuilder.AppendLine("       TipoDocumentoECF.Nm_TipoDocumentoECF,")
        vStringBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        vStringBuilder.AppendLine("FROM   RecebimentoPeloECF")
        vStringBuilder.AppendLine("       INNER JOIN TipoRecebimentoECF On TipoRecebimentoECF.Cd_TipoRecebimentoECF = RecebimentoPeloECF.Cd_TipoRecebimentoECF")
        vStringBuilder.AppendLine("       INNER JOIN TipoDocumentoECF On TipoDocumentoECF.Cd_TipoDocumentoECF = RecebimentoPeloECF.Cd_TipoDocumentoECF")

        If CdPessoaUsuaria <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPeloECF.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If DtEmissao <> Nothing Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPeloECF.Dt_Emissao=@DtEmissao")

        End If

        If NoCOO <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPeloECF.No_COO=@NoCOO")

        End If

        If NoImpressora <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPeloECF.No_Impressora=@NoImpressora")

        End If

        If NoRecebimentoPeloECF <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPeloECF.No_RecebimentoPeloECF=@NoRecebimentoPeloECF")

        End If

        Return vStringBuilder.ToString

    End Function

    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, _
                                            ByRef DtEmissao As Date, _
                                            ByRef NoCOO As Int32, _
                                            ByRef NoImpressora As Byte, _
                                            ByRef NoRecebimentoPeloECF As Int32) As String

        Dim vStringBuilder As New System.Text.StringBuilder
        Dim iniciouWhere As Boolean

        vStringBuilder.AppendLine("SELECT ")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.Cd_PessoaUsuaria,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.Cd_TipoDocumentoECF,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.Cd_TipoRecebimentoECF,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.Dt_Emissao,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.Dt_Movimento,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.No_ChecksumPAF,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.No_COO,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.No_Impressora,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.No_Recebimento,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.No_RecebimentoPeloECF,")
        vStringBuilder.AppendLine("       RecebimentoPeloECF.Vl_Recebimento")
        vStringBuilder.AppendLine("FROM   RecebimentoPeloECF")

        If CdPessoaUsuaria <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPeloECF.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If DtEmissao <> Nothing Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPeloECF.Dt_Emissao=@DtEmissao")

        End If

        If NoCOO <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPeloECF.No_COO=@NoCOO")

        End If

        If NoImpressora <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPeloECF.No_Impressora=@NoImpressora")

        End If

        If NoRecebimentoPeloECF <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPeloECF.No_RecebimentoPeloECF=@NoRecebimentoPeloECF")

        End If

        Return vStringBuilder.ToString

    End Function

    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, _
                                                     ByRef DtEmissao As Date, _
                                                     ByRef NoCOO As Int32, _
                                                     ByRef NoImpressora As Byte, _
                                                     ByRef NoRecebimentoPeloECF As Int32) As String

        Dim vStringBuilder As New System.Text.StringBuilder
        Dim iniciouWhere As Boolean

        vStringBuilder.AppendLine("SELECT ")
        vStringBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        vStringBuilder.AppendLine("FROM   RecebimentoPeloECF")
        vStringBuilder.AppendLine("       INNER JOIN TipoRecebimentoECF On TipoRecebimentoECF.Cd_TipoRecebimentoECF = RecebimentoPeloECF.Cd_TipoRecebimentoECF")
        vStringBuilder.AppendLine("       INNER JOIN TipoDocumentoECF On TipoDocumentoECF.Cd_TipoDocumentoECF = RecebimentoPeloECF.Cd_TipoDocumentoECF")

        If CdPessoaUsuaria <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPeloECF.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If DtEmissao <> Nothing Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPeloECF.Dt_Emissao=@DtEmissao")

        End If

        If NoCOO <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPeloECF.No_COO=@NoCOO")

        End If

        If NoImpressora <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPeloECF.No_Impressora=@NoImpressora")

        End If

        If NoRecebimentoPeloECF <> 0 Then

            If Not iniciouWhere Then
                vStringBuilder.AppendLine("WHERE    ")
                iniciouWhere = True
            Else
                vStringBuilder.AppendLine("         And ")
            End If

            vStringBuilder.AppendLine("RecebimentoPeloECF.No_RecebimentoPeloECF=@NoRecebimentoPeloECF")

        End If

        Return vStringBuilder.ToString

    End Function

#End Region

#Region "Incluir"

    Friend Shared Function _consultarSQLInsert() As String

        Dim vStringBuilder As New System.Text.StringBuilder

        vStringBuilder.AppendLine("INSERT INTO RecebimentoPeloECF")
        vStringBuilder.AppendLine("           (Cd_PessoaUsuaria")
        vStringBuilder.AppendLine("           ,Cd_TipoDocumentoECF")
        vStringBuilder.AppendLine("           ,Cd_TipoRecebimentoECF")
        vStringBuilder.AppendLine("           ,Dt_Emissao")
        vStringBuilder.AppendLine("           ,Dt_Movimento")
        vStringBuilder.AppendLine("           ,No_ChecksumPAF")
        vStringBuilder.AppendLine("           ,No_COO")
        vStringBuilder.AppendLine("           ,No_Impressora")
        vStringBuilder.AppendLine("           ,No_Recebimento")
        vStringBuilder.AppendLine("           ,No_RecebimentoPeloECF")
        vStringBuilder.AppendLine("           ,Ic_Sincronizado")
        vStringBuilder.AppendLine("           ,Vl_Recebimento)")
        vStringBuilder.AppendLine("VALUES")
        vStringBuilder.AppendLine("           (@Cd_PessoaUsuaria")
        vStringBuilder.AppendLine("           ,@Cd_TipoDocumentoECF")
        vStringBuilder.AppendLine("           ,@Cd_TipoRecebimentoECF")
        vStringBuilder.AppendLine("           ,@Dt_Emissao")
        vStringBuilder.AppendLine("           ,@Dt_Movimento")
        vStringBuilder.AppendLine("           ,@No_ChecksumPAF")
        vStringBuilder.AppendLine("           ,@No_COO")
        vStringBuilder.AppendLine("           ,@No_Impressora")
        vStringBuilder.AppendLine("           ,@No_Recebimento")
        vStringBuilder.AppendLine("           ,@No_RecebimentoPeloECF")
        vStringBuilder.AppendLine("           ,@Ic_Sincronizado")
        vStringBuilder.AppendLine("           ,@Vl_Recebimento)")

        Return vStringBuilder.ToString

    End Function

#End Region

#Region "Alterar"

    Friend Shared Function _consultarSQLUpdate() As String

        Dim vStringBuilder As New System.Text.StringBuilder

        vStringBuilder.AppendLine("Update RecebimentoPeloECF")
        vStringBuilder.AppendLine("SET    Cd_TipoDocumentoECF = @Cd_TipoDocumentoECF")
        vStringBuilder.AppendLine("      ,Cd_TipoRecebimentoECF = @Cd_TipoRecebimentoECF")
        vStringBuilder.AppendLine("      ,Dt_Movimento = @Dt_Movimento")
        vStringBuilder.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        vStringBuilder.AppendLine("      ,No_Recebimento = @No_Recebimento")
        vStringBuilder.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        vStringBuilder.AppendLine("      ,Vl_Recebimento = @Vl_Recebimento")
        vStringBuilder.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        vStringBuilder.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        vStringBuilder.AppendLine("       And No_COO = @No_COO")
        vStringBuilder.AppendLine("       And No_Impressora = @No_Impressora")
        vStringBuilder.AppendLine("       And No_RecebimentoPeloECF = @No_RecebimentoPeloECF")

        Return vStringBuilder.ToString

    End Function

#End Region

#Region "Deletar"

    Friend Shared Function _consultarSQLDelete() As String

        Dim vStringBuilder As New System.Text.StringBuilder

        vStringBuilder.AppendLine("DELETE ")
        vStringBuilder.AppendLine("FROM   RecebimentoPeloECF")
        vStringBuilder.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        vStringBuilder.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        vStringBuilder.AppendLine("       And No_COO = @No_COO")
        vStringBuilder.AppendLine("       And No_Impressora = @No_Impressora")
        vStringBuilder.AppendLine("       And No_RecebimentoPeloECF = @No_RecebimentoPeloECF")

        Return vStringBuilder.ToString

    End Function

#End Region

#Region "CheckSumPAF"

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim vStringBuilder As New System.Text.StringBuilder

        vStringBuilder.AppendLine("Update RecebimentoPeloECF")
        vStringBuilder.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_PessoaUsuaria,No_Recebimento,No_Impressora,Dt_Emissao,No_COO,Cd_TipoRecebimentoECF,Cd_TipoDocumentoECF,Vl_Recebimento,Dt_Movimento)")
        vStringBuilder.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        vStringBuilder.AppendLine("       And No_Impressora = @No_Impressora")
        vStringBuilder.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        vStringBuilder.AppendLine("       And No_COO = @No_COO")
        vStringBuilder.AppendLine("       And No_RecebimentoPeloECF = @No_RecebimentoPeloECF")

        Return vStringBuilder.ToString

    End Function

    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim vStringBuilder As New System.Text.StringBuilder

        vStringBuilder.AppendLine("UPDATE CheckSumTabela")
        vStringBuilder.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(No_RecebimentoPeloECF),0) FROM RecebimentoPeloECF)")
        vStringBuilder.AppendLine("WHERE  Nm_Tabela = 'RecebimentoPeloECF'")

        Return vStringBuilder.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim vStringBuilder As New System.Text.StringBuilder

        vStringBuilder.AppendLine("SELECT ABS(IsNull(Count(No_RecebimentoPeloECF),0)) - ABS(IsNull((SELECT CheckSumTabela.No_CheckSum")
        vStringBuilder.AppendLine("                                                                 FROM   CheckSumTabela")
        vStringBuilder.AppendLine("                                                                 WHERE  CheckSumTabela.Nm_Tabela = 'RecebimentoPeloECF'),0)) As Qt_DiferencaCheckSum")
        vStringBuilder.AppendLine("FROM RecebimentoPeloECF")

        Return vStringBuilder.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim vStringBuilder As New System.Text.StringBuilder

        vStringBuilder.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) -ABS(BINARY_CHECKSUM('na67ca',Cd_PessoaUsuaria,No_Recebimento,No_Impressora,Dt_Emissao,No_COO,Cd_TipoRecebimentoECF,Cd_TipoDocumentoECF,Vl_Recebimento,Dt_Movimento)) As Qt_DiferencaCheckSum")
        vStringBuilder.AppendLine("FROM   RecebimentoPeloECF")
        vStringBuilder.AppendLine("WHERE  Cd_PessoaUsuaria =@Cd_PessoaUsuaria")
        vStringBuilder.AppendLine("       And No_Impressora = @No_Impressora")
        vStringBuilder.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        vStringBuilder.AppendLine("       And No_COO = @No_COO")
        vStringBuilder.AppendLine("       And No_RecebimentoPeloECF = @No_RecebimentoPeloECF")

        Return vStringBuilder.ToString

    End Function

#End Region

End Class
