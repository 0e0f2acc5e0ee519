Friend Class CartaoDALSQL

#Region "Select - Identificador"
    ''' <summary>
    ''' Returns a two-statement batch that first reads the next card code and then advances the
    ''' counter, so the caller gets the value from before the increment and the next call gets a new
    ''' one.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim Str As New System.Text.StringBuilder
        ' The sequence and Parametro.No_BD are joined as text before conversion, so No_Sequencial
        ' 42 with No_BD 7 gives '427' and returns 427, not 49.
        Str.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        Str.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        Str.AppendLine("WHERE  Nm_Atributo = 'Cd_Cartao'")
        ' The increment runs after the SELECT in the same batch; putting it first would skip a
        ' number and return the incremented value.
        Str.AppendLine("UPDATE SequenciadorGeral ")
        Str.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        Str.AppendLine("WHERE  Nm_Atributo = 'Cd_Cartao'")
        Return Str.ToString
    End Function
#End Region

#Region "Select - Multiplos"
    ''' <summary>
    ''' Builds a list query where every argument left at its default adds no condition, so calling
    ''' it with no arguments returns all cards that have a matching Pessoa row.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdCartao As Int32 = Nothing, Optional CdCnpjCpf As String = "", Optional CdIEstRg As String = "", _
                                               Optional CdPessoaUsuaria As Int32 = Nothing, Optional CdTipoCartao As Int32 = Nothing, _
                                               Optional NmPessoa As String = "") As String

        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       Cartao.Cd_Cartao,")
        Str.AppendLine("       Cartao.Cd_Cliente,")
        Str.AppendLine("       Cartao.Cd_CnpjCpf,")
        Str.AppendLine("       Cartao.Cd_IEstRg,")
        Str.AppendLine("       Cartao.Cd_PessoaUsuaria,")
        Str.AppendLine("       Cartao.Cd_TipoCartao,")
        Str.AppendLine("       Cartao.Ic_Sincronizado,")
        Str.AppendLine("       Cartao.Nm_Pessoa,")
        Str.AppendLine("       Cartao.Nm_Pessoa As Nm_Cliente,")
        Str.AppendLine("       Cartao.No_TipoPessoa,")
        ' No_TipoPessoa values 0, 1 and 2 map to fixed labels; any other value, including NULL,
        ' gives an empty string.
        Str.AppendLine("       Case Cartao.No_TipoPessoa When 0 Then 'PESSOA NÃO DEFINIDA' When 1 Then 'PESSOA FISICA' When 2 Then 'PESSOA JURIDICA' Else '' End As Ds_TipoPessoa,")
        ' With a join, BINARY_CHECKSUM(*) covers the columns of both Cartao and Pessoa, so a
        ' change to the linked Pessoa row also changes No_CheckSum.
        Str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Str.AppendLine("FROM   Cartao")
        ' The inner join drops cards whose Cd_Cliente has no Pessoa row, so these reads can return
        ' fewer rows than _existeSQLSelect.
        Str.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Cartao.Cd_Cliente")
        ' P starts False, and comparing a Boolean to Nothing compares it to False, so the first
        ' condition added gets WHERE and each later one gets And.
        Dim P As Boolean
        ' An Int32 left at Nothing is 0, so a code of 0 can never be used as a filter value; it
        ' always means no condition.
        If CdCartao <> Nothing Then
            If P = Nothing Then
                Str.AppendLine("WHERE    ")
                P = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("Cartao.Cd_Cartao=@CdCartao")
        End If
        If CdCnpjCpf.Trim <> "" Then
            If P = Nothing Then
                Str.AppendLine("WHERE    ")
                P = True
            Else
                Str.AppendLine("         And ")
            End If
            ' The parameter is compared as given against the upper-cased column, so the caller
            ' must supply any wildcards and upper-case text for matches to work.
            Str.AppendLine("Upper(Cartao.Cd_CnpjCpf) Like @CdCnpjCpf")
        End If
        If CdIEstRg.Trim <> "" Then
            If P = Nothing Then
                Str.AppendLine("WHERE    ")
                P = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("Upper(Cartao.Cd_IEstRg) Like @CdIEstRg")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If P = Nothing Then
                Str.AppendLine("WHERE    ")
                P = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("Cartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoCartao <> Nothing Then
            If P = Nothing Then
                Str.AppendLine("WHERE    ")
                P = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("Cartao.Cd_TipoCartao=@CdTipoCartao")
        End If
        If NmPessoa.Trim <> "" Then
            If P = Nothing Then
                Str.AppendLine("WHERE    ")
                P = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("Upper(Cartao.Nm_Pessoa) Like @NmPessoa")
        End If
        ' For example, CdCartao 5 and NmPessoa "ANA%" give WHERE Cartao.Cd_Cartao=@CdCartao, then
        ' And, then Upper(Cartao.Nm_Pessoa) Like @NmPessoa, each on its own line.
        Return Str.ToString
    End Function
#End Region

#Region "Select - Unico"
    ''' <summary>
    ''' Returns the same columns as the list query but filters only on the three columns that form
    ''' the key in update and delete; the ByRef arguments are only read to choose conditions, never
    ''' changed.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdCartao As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCartao As Int32) As String
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       Cartao.Cd_Cartao,")
        Str.AppendLine("       Cartao.Cd_Cliente,")
        Str.AppendLine("       Cartao.Cd_CnpjCpf,")
        Str.AppendLine("       Cartao.Cd_IEstRg,")
        Str.AppendLine("       Cartao.Cd_PessoaUsuaria,")
        Str.AppendLine("       Cartao.Cd_TipoCartao,")
        Str.AppendLine("       Cartao.Ic_Sincronizado,")
        Str.AppendLine("       Cartao.Nm_Pessoa,")
        Str.AppendLine("       Cartao.Nm_Pessoa As Nm_Cliente,")
        Str.AppendLine("       Cartao.No_TipoPessoa,")
        Str.AppendLine("       Case Cartao.No_TipoPessoa When 0 Then 'PESSOA NÃO DEFINIDA' When 1 Then 'PESSOA FISICA' When 2 Then 'PESSOA JURIDICA' Else '' End As Ds_TipoPessoa,")
        Str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Str.AppendLine("FROM   Cartao")
        Str.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Cartao.Cd_Cliente")
        Dim P As Boolean
        If CdCartao <> Nothing Then
            If P = Nothing Then
                Str.AppendLine("WHERE    ")
                P = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("Cartao.Cd_Cartao=@CdCartao")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If P = Nothing Then
                Str.AppendLine("WHERE    ")
                P = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("Cartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoCartao <> Nothing Then
            If P = Nothing Then
                Str.AppendLine("WHERE    ")
                P = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("Cartao.Cd_TipoCartao=@CdTipoCartao")
        End If
        Return Str.ToString
    End Function
    ''' <summary>
    ''' Reads Cartao alone, with no join and no checksum, so a card is found even when its
    ''' Cd_Cliente has no Pessoa row.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCartao As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCartao As Int32) As String
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       Cartao.Cd_PessoaUsuaria,")
        Str.AppendLine("       Cartao.Cd_Cartao,")
        Str.AppendLine("       Cartao.Cd_Cliente,")
        Str.AppendLine("       Cartao.Cd_CnpjCpf,")
        Str.AppendLine("       Cartao.Cd_IEstRg,")
        Str.AppendLine("       Cartao.Cd_TipoCartao,")
        Str.AppendLine("       Cartao.Ic_Sincronizado,")
        Str.AppendLine("       Cartao.Nm_Pessoa,")
        Str.AppendLine("       Cartao.No_TipoPessoa")
        Str.AppendLine("FROM   Cartao")
        Dim P As Boolean
        If CdCartao <> Nothing Then
            If P = Nothing Then
                Str.AppendLine("WHERE    ")
                P = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("Cartao.Cd_Cartao=@CdCartao")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If P = Nothing Then
                Str.AppendLine("WHERE    ")
                P = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("Cartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoCartao <> Nothing Then
            If P = Nothing Then
                Str.AppendLine("WHERE    ")
                P = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("Cartao.Cd_TipoCartao=@CdTipoCartao")
        End If
        Return Str.ToString
    End Function

    ''' <summary>
    ''' Uses the same join and the same key conditions as _obterSQLSelect, so its No_CheckSum can be
    ''' compared with the value read earlier to detect a change to the row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCartao As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCartao As Int32) As String
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Str.AppendLine("FROM   Cartao")
        Str.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Cartao.Cd_Cliente")
        Dim P As Boolean
        If CdCartao <> Nothing Then
            If P = Nothing Then
                Str.AppendLine("WHERE    ")
                P = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("Cartao.Cd_Cartao=@CdCartao")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If P = Nothing Then
                Str.AppendLine("WHERE    ")
                P = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("Cartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoCartao <> Nothing Then
            If P = Nothing Then
                Str.AppendLine("WHERE    ")
                P = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("Cartao.Cd_TipoCartao=@CdTipoCartao")
        End If
        Return Str.ToString
    End Function

#End Region

#Region "Insert"
    ''' <summary>
    ''' Cd_Cartao is a parameter and not generated here, so the caller must supply a code that is
    ''' not already in use.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("INSERT INTO Cartao")
        Str.AppendLine("           (Cd_Cartao")
        Str.AppendLine("           ,Cd_Cliente")
        Str.AppendLine("           ,Cd_CnpjCpf")
        Str.AppendLine("           ,Cd_IEstRg")
        Str.AppendLine("           ,Cd_PessoaUsuaria")
        Str.AppendLine("           ,Cd_TipoCartao")
        Str.AppendLine("           ,Ic_Sincronizado")
        Str.AppendLine("           ,Nm_Pessoa")
        Str.AppendLine("           ,No_TipoPessoa)")
        Str.AppendLine("VALUES")
        Str.AppendLine("           (@Cd_Cartao")
        Str.AppendLine("           ,@Cd_Cliente")
        Str.AppendLine("           ,@Cd_CnpjCpf")
        Str.AppendLine("           ,@Cd_IEstRg")
        Str.AppendLine("           ,@Cd_PessoaUsuaria")
        Str.AppendLine("           ,@Cd_TipoCartao")
        Str.AppendLine("           ,@Ic_Sincronizado")
        Str.AppendLine("           ,@Nm_Pessoa")
        Str.AppendLine("           ,@No_TipoPessoa)")

        Return Str.ToString
    End Function
#End Region

#Region "Update"
    ''' <summary>
    ''' The three key columns appear only in WHERE, so this statement cannot change a card's key;
    ''' changing one requires a delete and an insert.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("Update Cartao")
        Str.AppendLine("SET    Cd_Cliente = @Cd_Cliente")
        Str.AppendLine("      ,Cd_CnpjCpf = @Cd_CnpjCpf")
        Str.AppendLine("      ,Cd_IEstRg = @Cd_IEstRg")
        Str.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        Str.AppendLine("      ,Nm_Pessoa = @Nm_Pessoa")
        Str.AppendLine("      ,No_TipoPessoa = @No_TipoPessoa")
        Str.AppendLine("WHERE  Cd_Cartao = @Cd_Cartao")
        Str.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Str.AppendLine("       And Cd_TipoCartao = @Cd_TipoCartao")
        Return Str.ToString
    End Function
#End Region

#Region "Delete"
    ''' <summary>
    ''' All three key parameters are always part of the condition, so the caller must bind every
    ''' one; a partial key matches nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("DELETE ")
        Str.AppendLine("FROM   Cartao")
        Str.AppendLine("WHERE  Cd_Cartao = @Cd_Cartao")
        Str.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Str.AppendLine("       And Cd_TipoCartao = @Cd_TipoCartao")
        Return Str.ToString
    End Function
#End Region

#Region "SQL de Integridade"
    ''' <summary>
    ''' Stores a checksum of the listed columns in No_CheckSumPAF for one keyed row;
    ''' _selectValidarCheckSumDeRegistroPAFSQL recomputes the same expression, so both column lists
    ''' must change together.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("Update Cartao")
        Str.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_Cliente")
        Str.AppendLine("      ,Cd_CnpjCpf")
        Str.AppendLine("      ,Cd_IEstRg")
        Str.AppendLine("      ,Ic_Sincronizado")
        Str.AppendLine("      ,Nm_Pessoa")
        Str.AppendLine("      ,No_TipoPessoa")
        Str.AppendLine("WHERE  Cd_Cartao = @Cd_Cartao")
        Str.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Str.AppendLine("       And Cd_TipoCartao = @Cd_TipoCartao")
        Return Str.ToString
    End Function
    ''' <summary>
    ''' The stored table value is the row count, not a content hash; if no CheckSumTabela row has
    ''' Nm_Tabela 'Cartao', nothing is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("UPDATE CheckSumTabela")
        Str.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Cartao)")
        Str.AppendLine("WHERE  Nm_Tabela = 'Cartao'")
        Return Str.ToString
    End Function
    ''' <summary>
    ''' Returns the current row count minus the stored count, so 0 means unchanged; 10 rows now
    ''' against a stored 8 gives 2, and a missing CheckSumTabela row gives NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        Str.AppendLine("                             FROM   CheckSumTabela")
        Str.AppendLine("                            WHERE  Nm_Tabela = 'Cartao') As Qt_DiferencaCheckSum")
        Str.AppendLine("FROM   Cartao")
        Return Str.ToString
    End Function
    ''' <summary>
    ''' Subtracts the recomputed checksum from the stored one, so a result of 0 means the listed
    ''' columns of that row match the last stored value.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_Cliente")
        Str.AppendLine("      ,Cd_CnpjCpf")
        Str.AppendLine("      ,Cd_IEstRg")
        Str.AppendLine("      ,Ic_Sincronizado")
        Str.AppendLine("      ,Nm_Pessoa")
        Str.AppendLine("      ,No_TipoPessoa")
        Str.AppendLine("WHERE  Cd_Cartao = @Cd_Cartao")
        Str.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Str.AppendLine("       And Cd_TipoCartao = @Cd_TipoCartao")
        Return Str.ToString
    End Function
#End Region

End Class
