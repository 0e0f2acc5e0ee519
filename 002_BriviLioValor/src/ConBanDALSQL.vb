Friend Class ConBanDALSQL

#Region "Consultar"
    ''' <summary>
    ''' Returns the next ConBan code as the current maximum plus one. On an empty table, Max gives
    ''' NULL and IsNull turns it into 0, so the result is 1. With a maximum of 7, the result is 8.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim oSql = New System.Text.StringBuilder
        oSql.AppendLine("Select IsNull(Max(ConBan.Cd_ConBan), 0) + 1 As CdConBan")
        oSql.AppendLine("From ConBan")
        oSql.AppendLine("")

        Return oSql.ToString

    End Function
    Friend Shared Function _consultarSQLSelect(Optional CdAgencia As Integer = 0, Optional CdBanco As Integer = 0, Optional CdClienteBanco As Integer = 0, Optional CdConBan As Integer = 0, Optional CdConta As Integer = 0, Optional CdContaCMC7 As String = "", Optional CdPessoaUsuaria As Integer = 0, Optional NmCorrentista As String = "", Optional NmGerente As String = "", Optional IcUtilizaChequeTroco As Integer = -1) As String

        Dim oSql = New System.Text.StringBuilder
        oSql.AppendLine("SELECT ")
        oSql.AppendLine("       ConBan.Cd_Agencia,")
        oSql.AppendLine("       ConBan.Cd_Banco,")
        oSql.AppendLine("       ConBan.Cd_ClienteBanco,")
        oSql.AppendLine("       ConBan.Cd_ConBan,")
        oSql.AppendLine("       ConBan.Cd_Conta,")
        oSql.AppendLine("       ConBan.Cd_ContaCMC7,")
        oSql.AppendLine("       ConBan.Cd_ContaGerencialAtivo,")
        oSql.AppendLine("       ConBan.Cd_PessoaUsuaria,")
        oSql.AppendLine("       ConBan.Cd_Telefone,")
        oSql.AppendLine("       ConBan.Dv_Agencia,")
        oSql.AppendLine("       ConBan.Dv_Conta,")
        oSql.AppendLine("       ConBan.Ic_Sincronizado,")
        oSql.AppendLine("       ConBan.Nm_Correntista,")
        oSql.AppendLine("       ConBan.Nm_Gerente,")
        oSql.AppendLine("       ConBan.Vl_LimiteChequeEsp,")
        oSql.AppendLine("       ConBan.Ic_UtilizaChequeTroco,")
        oSql.AppendLine("       ConBan.Ds_ConvenioNoBanco,")
        oSql.AppendLine("       ConBan.Ic_UtilizaExtratoArquivoOFX,")
        ' Two display labels are built by concatenating text and converted codes. Under SQL
        ' Server's default null-concatenation setting, a NULL Nm_Correntista makes both labels
        ' NULL.
        oSql.AppendLine("       ConBan.Nm_Correntista + ' - ' + Convert(Varchar,ConBan.Cd_Banco) + ' - AG: ' + Convert(Varchar,ConBan.Cd_Agencia) + ' - C/C: ' + Convert(Varchar,ConBan.Cd_Conta) As Ds_ContaCorrentista,")
        oSql.AppendLine("      'BCO:' + Convert(Varchar,ConBan.Cd_Banco) + ' - AG:' + Convert(Varchar,ConBan.Cd_Agencia) + ' - C/C:' + Convert(Varchar,ConBan.Cd_Conta) + ' - ' + ConBan.Nm_Correntista As Ds_Conta,")
        oSql.AppendLine("       Banco.Nm_Banco,")
        ' BINARY_CHECKSUM(*) covers every column of the joined row, including the Banco columns. A
        ' change to the bank's row therefore also changes this value.
        oSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        oSql.AppendLine("FROM   ConBan")
        oSql.AppendLine("      INNER JOIN Banco On Banco.Cd_Banco = ConBan.Cd_Banco")

        ' Tracks whether WHERE has already been written. The first active filter emits WHERE and
        ' each later one emits And, which keeps the clause valid whichever subset of filters is
        ' set. Each predicate goes on its own line after the keyword.
        Dim IcPrimeiroWhere As Boolean
        If CdAgencia <> 0 Then
            If IcPrimeiroWhere = False Then
                oSql.AppendLine("WHERE    ")
                IcPrimeiroWhere = True
            Else
                oSql.AppendLine("         And ")
            End If
            oSql.AppendLine("ConBan.Cd_Agencia=@CdAgencia")
        End If
        If CdBanco <> 0 Then
            If IcPrimeiroWhere = False Then
                oSql.AppendLine("WHERE    ")
                IcPrimeiroWhere = True
            Else
                oSql.AppendLine("         And ")
            End If
            oSql.AppendLine("ConBan.Cd_Banco=@CdBanco")
        End If
        If CdClienteBanco <> 0 Then
            If IcPrimeiroWhere = False Then
                oSql.AppendLine("WHERE    ")
                IcPrimeiroWhere = True
            Else
                oSql.AppendLine("         And ")
            End If
            oSql.AppendLine("ConBan.Cd_ClienteBanco=@CdClienteBanco")
        End If
        If CdConBan <> 0 Then
            If IcPrimeiroWhere = False Then
                oSql.AppendLine("WHERE    ")
                IcPrimeiroWhere = True
            Else
                oSql.AppendLine("         And ")
            End If
            oSql.AppendLine("ConBan.Cd_ConBan=@CdConBan")
        End If
        If CdConta <> 0 Then
            If IcPrimeiroWhere = False Then
                oSql.AppendLine("WHERE    ")
                IcPrimeiroWhere = True
            Else
                oSql.AppendLine("         And ")
            End If
            oSql.AppendLine("ConBan.Cd_Conta=@CdConta")
        End If
        If CdContaCMC7.Trim <> "" Then
            If IcPrimeiroWhere = False Then
                oSql.AppendLine("WHERE    ")
                IcPrimeiroWhere = True
            Else
                oSql.AppendLine("         And ")
            End If
            ' The column is uppercased before LIKE, but the bound value is used as given. Any
            ' wildcards and any matching case must already be in the parameter the caller binds.
            oSql.AppendLine("Upper(ConBan.Cd_ContaCMC7) Like @CdContaCMC7")
        End If
        If CdPessoaUsuaria <> 0 Then
            If IcPrimeiroWhere = False Then
                oSql.AppendLine("WHERE    ")
                IcPrimeiroWhere = True
            Else
                oSql.AppendLine("         And ")
            End If
            oSql.AppendLine("ConBan.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NmCorrentista.Trim <> "" Then
            If IcPrimeiroWhere = False Then
                oSql.AppendLine("WHERE    ")
                IcPrimeiroWhere = True
            Else
                oSql.AppendLine("         And ")
            End If
            oSql.AppendLine("Upper(ConBan.Nm_Correntista) Like @NmCorrentista")
        End If
        If NmGerente.Trim <> "" Then
            If IcPrimeiroWhere = False Then
                oSql.AppendLine("WHERE    ")
                IcPrimeiroWhere = True
            Else
                oSql.AppendLine("         And ")
            End If
            oSql.AppendLine("Upper(ConBan.Nm_Gerente) Like @NmGerente")
        End If
        ' Unlike the other filters, this predicate is added for 0 as well as 1. Only the -1
        ' default leaves it out.
        If IcUtilizaChequeTroco <> -1 Then
            If IcPrimeiroWhere = False Then
                oSql.AppendLine("WHERE    ")
                IcPrimeiroWhere = True
            Else
                oSql.AppendLine("         And ")
            End If
            oSql.AppendLine("ConBan.Ic_UtilizaChequeTroco = @IcUtilizaChequeTroco")
        End If
        ' Sorting by Cd_ConBan gives callers a stable order regardless of which filters were
        ' applied.
        oSql.AppendLine("ORDER BY ConBan.Cd_ConBan")

        Return oSql.ToString

    End Function
    ''' <summary>
    ''' Builds the single-record query on the same four codes that key the update and delete
    ''' commands. Any code left at 0 is dropped from the WHERE, so a partly filled key can match
    ''' several rows, and all zeros match every joined row. Unlike the list query, there is no ORDER
    ''' BY. The ByRef parameters are only read here.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdAgencia As Integer, ByRef CdBanco As Integer, ByRef CdConta As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim oSql = New System.Text.StringBuilder
        oSql.AppendLine("SELECT ")
        oSql.AppendLine("       ConBan.Cd_Agencia,")
        oSql.AppendLine("       ConBan.Cd_Banco,")
        oSql.AppendLine("       ConBan.Cd_ClienteBanco,")
        oSql.AppendLine("       ConBan.Cd_ConBan,")
        oSql.AppendLine("       ConBan.Cd_Conta,")
        oSql.AppendLine("       ConBan.Cd_ContaCMC7,")
        oSql.AppendLine("       ConBan.Cd_ContaGerencialAtivo,")
        oSql.AppendLine("       ConBan.Cd_PessoaUsuaria,")
        oSql.AppendLine("       ConBan.Cd_Telefone,")
        oSql.AppendLine("       ConBan.Dv_Agencia,")
        oSql.AppendLine("       ConBan.Dv_Conta,")
        oSql.AppendLine("       ConBan.Ic_Sincronizado,")
        oSql.AppendLine("       ConBan.Nm_Correntista,")
        oSql.AppendLine("       ConBan.Nm_Gerente,")
        oSql.AppendLine("       ConBan.Vl_LimiteChequeEsp,")
        oSql.AppendLine("       ConBan.Ic_UtilizaChequeTroco,")
        oSql.AppendLine("       ConBan.Ds_ConvenioNoBanco,")
        oSql.AppendLine("       ConBan.Ic_UtilizaExtratoArquivoOFX,")
        oSql.AppendLine("       ConBan.Nm_Correntista + ' - ' + Convert(Varchar,ConBan.Cd_Banco) + ' - AG: ' + Convert(Varchar,ConBan.Cd_Agencia) + ' - C/C: ' + Convert(Varchar,ConBan.Cd_Conta) As Ds_ContaCorrentista,")
        oSql.AppendLine("      'BCO:' + Convert(Varchar,ConBan.Cd_Banco) + ' - AG:' + Convert(Varchar,ConBan.Cd_Agencia) + ' - C/C:' + Convert(Varchar,ConBan.Cd_Conta) + ' - ' + ConBan.Nm_Correntista As Ds_Conta,")
        oSql.AppendLine("       Banco.Nm_Banco,")
        ' Uses the same FROM and INNER JOIN as _obterNoCheckSumSQLSelect. For the same row, the
        ' No_CheckSum from both queries is computed over the same columns and can be compared
        ' directly.
        oSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        oSql.AppendLine("FROM   ConBan")
        oSql.AppendLine("      INNER JOIN Banco On Banco.Cd_Banco = ConBan.Cd_Banco")

        Dim IcPrimeiroWhere As Boolean
        If CdAgencia <> 0 Then
            If IcPrimeiroWhere = False Then
                oSql.AppendLine("WHERE    ")
                IcPrimeiroWhere = True
            Else
                oSql.AppendLine("         And ")
            End If
            oSql.AppendLine("ConBan.Cd_Agencia=@CdAgencia")
        End If
        If CdBanco <> 0 Then
            If IcPrimeiroWhere = False Then
                oSql.AppendLine("WHERE    ")
                IcPrimeiroWhere = True
            Else
                oSql.AppendLine("         And ")
            End If
            oSql.AppendLine("ConBan.Cd_Banco=@CdBanco")
        End If
        If CdConta <> 0 Then
            If IcPrimeiroWhere = False Then
                oSql.AppendLine("WHERE    ")
                IcPrimeiroWhere = True
            Else
                oSql.AppendLine("         And ")
            End If
            oSql.AppendLine("ConBan.Cd_Conta=@CdConta")
        End If
        If CdPessoaUsuaria <> 0 Then
            If IcPrimeiroWhere = False Then
                oSql.AppendLine("WHERE    ")
                IcPrimeiroWhere = True
            Else
                oSql.AppendLine("         And ")
            End If
            oSql.AppendLine("ConBan.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return oSql.ToString
    End Function
    ''' <summary>
    ''' Builds an existence lookup on the four key codes, with the same zero-skipping rules as
    ''' _obterSQLSelect. It reads ConBan alone, with no join and no checksum. A row whose Cd_Banco
    ''' has no match in Banco is found here but not by the joined queries.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdAgencia As Integer, ByRef CdBanco As Integer, ByRef CdConta As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim oSql = New System.Text.StringBuilder
        oSql.AppendLine("SELECT ")
        oSql.AppendLine("       ConBan.Cd_PessoaUsuaria,")
        oSql.AppendLine("       ConBan.Cd_Agencia,")
        oSql.AppendLine("       ConBan.Cd_Banco,")
        oSql.AppendLine("       ConBan.Cd_ClienteBanco,")
        oSql.AppendLine("       ConBan.Cd_ConBan,")
        oSql.AppendLine("       ConBan.Cd_Conta,")
        oSql.AppendLine("       ConBan.Cd_ContaCMC7,")
        oSql.AppendLine("       ConBan.Cd_ContaGerencialAtivo,")
        oSql.AppendLine("       ConBan.Cd_Telefone,")
        oSql.AppendLine("       ConBan.Dv_Agencia,")
        oSql.AppendLine("       ConBan.Dv_Conta,")
        oSql.AppendLine("       ConBan.Ic_Sincronizado,")
        oSql.AppendLine("       ConBan.Nm_Correntista,")
        oSql.AppendLine("       ConBan.Nm_Gerente,")
        oSql.AppendLine("       ConBan.Vl_LimiteChequeEsp,")
        oSql.AppendLine("       ConBan.Ic_UtilizaChequeTroco,")
        oSql.AppendLine("       ConBan.Ds_ConvenioNoBanco,")
        oSql.AppendLine("       ConBan.Ic_UtilizaExtratoArquivoOFX")
        ' There is no join to Banco here, so Nm_Banco and the computed labels are not available in
        ' this result.
        oSql.AppendLine("FROM   ConBan")

        Dim IcPrimeiroWhere As Boolean
        If CdAgencia <> 0 Then
            If IcPrimeiroWhere = False Then
                oSql.AppendLine("WHERE    ")
                IcPrimeiroWhere = True
            Else
                oSql.AppendLine("         And ")
            End If
            oSql.AppendLine("ConBan.Cd_Agencia=@CdAgencia")
        End If
        If CdBanco <> 0 Then
            If IcPrimeiroWhere = False Then
                oSql.AppendLine("WHERE    ")
                IcPrimeiroWhere = True
            Else
                oSql.AppendLine("         And ")
            End If
            oSql.AppendLine("ConBan.Cd_Banco=@CdBanco")
        End If
        If CdConta <> 0 Then
            If IcPrimeiroWhere = False Then
                oSql.AppendLine("WHERE    ")
                IcPrimeiroWhere = True
            Else
                oSql.AppendLine("         And ")
            End If
            oSql.AppendLine("ConBan.Cd_Conta=@CdConta")
        End If
        If CdPessoaUsuaria <> 0 Then
            If IcPrimeiroWhere = False Then
                oSql.AppendLine("WHERE    ")
                IcPrimeiroWhere = True
            Else
                oSql.AppendLine("         And ")
            End If
            oSql.AppendLine("ConBan.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return oSql.ToString
    End Function
    ''' <summary>
    ''' Returns only the row checksum for the given key codes. It lets a caller check whether a
    ''' previously read row has changed without fetching every column.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAgencia As Integer, ByRef CdBanco As Integer, ByRef CdConta As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim oSql = New System.Text.StringBuilder
        oSql.AppendLine("SELECT ")
        oSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        oSql.AppendLine("FROM   ConBan")
        ' The join must match _obterSQLSelect exactly. Dropping or changing it would alter the
        ' columns covered by BINARY_CHECKSUM(*), and the two values would stop agreeing.
        oSql.AppendLine("       INNER JOIN Banco On Banco.Cd_Banco = ConBan.Cd_Banco")

        Dim IcPrimeiroWhere As Boolean
        If CdAgencia <> 0 Then
            If IcPrimeiroWhere = False Then
                oSql.AppendLine("WHERE    ")
                IcPrimeiroWhere = True
            Else
                oSql.AppendLine("         And ")
            End If
            oSql.AppendLine("ConBan.Cd_Agencia=@CdAgencia")
        End If
        If CdBanco <> 0 Then
            If IcPrimeiroWhere = False Then
                oSql.AppendLine("WHERE    ")
                IcPrimeiroWhere = True
            Else
                oSql.AppendLine("         And ")
            End If
            oSql.AppendLine("ConBan.Cd_Banco=@CdBanco")
        End If
        If CdConta <> 0 Then
            If IcPrimeiroWhere = False Then
                oSql.AppendLine("WHERE    ")
                IcPrimeiroWhere = True
            Else
                oSql.AppendLine("         And ")
            End If
            oSql.AppendLine("ConBan.Cd_Conta=@CdConta")
        End If
        If CdPessoaUsuaria <> 0 Then
            If IcPrimeiroWhere = False Then
                oSql.AppendLine("WHERE    ")
                IcPrimeiroWhere = True
            Else
                oSql.AppendLine("         And ")
            End If
            oSql.AppendLine("ConBan.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return oSql.ToString
    End Function
#End Region

#Region "Manter"
    ''' <summary>
    ''' Writes all eighteen stored columns, including Cd_ConBan. The caller must supply that code,
    ''' for example from _consultarSQLSelectIdentificador, because nothing here generates it.
    ''' No_CheckSumPAF is not set by this insert.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim oSql = New System.Text.StringBuilder
        oSql.AppendLine("INSERT INTO ConBan")
        oSql.AppendLine("           (Cd_Agencia")
        oSql.AppendLine("           ,Cd_Banco")
        oSql.AppendLine("           ,Cd_ClienteBanco")
        oSql.AppendLine("           ,Cd_ConBan")
        oSql.AppendLine("           ,Cd_Conta")
        oSql.AppendLine("           ,Cd_ContaCMC7")
        oSql.AppendLine("           ,Cd_ContaGerencialAtivo")
        oSql.AppendLine("           ,Cd_PessoaUsuaria")
        oSql.AppendLine("           ,Cd_Telefone")
        oSql.AppendLine("           ,Dv_Agencia")
        oSql.AppendLine("           ,Dv_Conta")
        oSql.AppendLine("           ,Ic_Sincronizado")
        oSql.AppendLine("           ,Nm_Correntista")
        oSql.AppendLine("           ,Nm_Gerente")
        oSql.AppendLine("           ,Vl_LimiteChequeEsp")
        oSql.AppendLine("           ,Ic_UtilizaChequeTroco")
        oSql.AppendLine("           ,Ds_ConvenioNoBanco")
        oSql.AppendLine("           ,Ic_UtilizaExtratoArquivoOFX)")
        oSql.AppendLine("VALUES")
        oSql.AppendLine("           (@Cd_Agencia")
        oSql.AppendLine("           ,@Cd_Banco")
        oSql.AppendLine("           ,@Cd_ClienteBanco")
        oSql.AppendLine("           ,@Cd_ConBan")
        oSql.AppendLine("           ,@Cd_Conta")
        oSql.AppendLine("           ,@Cd_ContaCMC7")
        oSql.AppendLine("           ,@Cd_ContaGerencialAtivo")
        oSql.AppendLine("           ,@Cd_PessoaUsuaria")
        oSql.AppendLine("           ,@Cd_Telefone")
        oSql.AppendLine("           ,@Dv_Agencia")
        oSql.AppendLine("           ,@Dv_Conta")
        oSql.AppendLine("           ,@Ic_Sincronizado")
        oSql.AppendLine("           ,@Nm_Correntista")
        oSql.AppendLine("           ,@Nm_Gerente")
        oSql.AppendLine("           ,@Vl_LimiteChequeEsp")
        oSql.AppendLine("           ,@Ic_UtilizaChequeTroco")
        oSql.AppendLine("           ,@Ds_ConvenioNoBanco")
        oSql.AppendLine("           ,@Ic_UtilizaExtratoArquivoOFX)")

        Return oSql.ToString

    End Function

    ''' <summary>
    ''' Updates every non-key column, including Cd_ConBan. It leaves the four key codes unchanged
    ''' because they are used only in the WHERE. A key that matches no row updates nothing and
    ''' raises no error from the SQL itself.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim oSql = New System.Text.StringBuilder

        oSql.AppendLine("Update ConBan")
        oSql.AppendLine("SET    Cd_ClienteBanco = @Cd_ClienteBanco")
        oSql.AppendLine("      ,Cd_ConBan = @Cd_ConBan")
        oSql.AppendLine("      ,Cd_ContaCMC7 = @Cd_ContaCMC7")
        oSql.AppendLine("      ,Cd_ContaGerencialAtivo = @Cd_ContaGerencialAtivo")
        oSql.AppendLine("      ,Cd_Telefone = @Cd_Telefone")
        oSql.AppendLine("      ,Dv_Agencia = @Dv_Agencia")
        oSql.AppendLine("      ,Dv_Conta = @Dv_Conta")
        oSql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        oSql.AppendLine("      ,Nm_Correntista = @Nm_Correntista")
        oSql.AppendLine("      ,Nm_Gerente = @Nm_Gerente")
        oSql.AppendLine("      ,Vl_LimiteChequeEsp = @Vl_LimiteChequeEsp")
        oSql.AppendLine("      ,Ic_UtilizaChequeTroco = @Ic_UtilizaChequeTroco")
        oSql.AppendLine("      ,Ds_ConvenioNoBanco = @Ds_ConvenioNoBanco")
        oSql.AppendLine("      ,Ic_UtilizaExtratoArquivoOFX = @Ic_UtilizaExtratoArquivoOFX")
        ' Every key part is always required here, unlike the query builders, so a 0 is compared
        ' literally rather than skipped.
        oSql.AppendLine("WHERE  Cd_Agencia = @Cd_Agencia")
        oSql.AppendLine("       And Cd_Banco = @Cd_Banco")
        oSql.AppendLine("       And Cd_Conta = @Cd_Conta")
        oSql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return oSql.ToString

    End Function

    ''' <summary>
    ''' Deletes by the same four-part key as the update. The key is matched in full, so at most the
    ''' rows sharing all four values are removed.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim oSql = New System.Text.StringBuilder

        oSql.AppendLine("DELETE ")
        oSql.AppendLine("FROM   ConBan")
        oSql.AppendLine("WHERE  Cd_Agencia = @Cd_Agencia")
        oSql.AppendLine("       And Cd_Banco = @Cd_Banco")
        oSql.AppendLine("       And Cd_Conta = @Cd_Conta")
        oSql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return oSql.ToString

    End Function
#End Region

#Region "PAF"

    ''' <summary>
    ''' Stores a per-row checksum in No_CheckSumPAF for the row matching the four key codes.
    ''' _selectValidarCheckSumDeRegistroPAFSQL later recomputes the same expression and subtracts it
    ''' from this stored value. This command must run after each write that changes a covered
    ''' column, or the next validation will show a difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim oSql = New System.Text.StringBuilder

        oSql.AppendLine("Update ConBan")
        ' The checksum covers a fixed literal followed by ten columns. The key codes, Cd_ConBan,
        ' Cd_ContaGerencialAtivo, Ds_ConvenioNoBanco and Ic_UtilizaExtratoArquivoOFX are not
        ' covered, so changing only those leaves the value unchanged. The literal, the column list
        ' and their order must stay identical to the validation query.
        oSql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_ClienteBanco")
        oSql.AppendLine("      ,Cd_ContaCMC7")
        oSql.AppendLine("      ,Cd_Telefone")
        oSql.AppendLine("      ,Dv_Agencia")
        oSql.AppendLine("      ,Dv_Conta")
        oSql.AppendLine("      ,Ic_Sincronizado")
        oSql.AppendLine("      ,Nm_Correntista")
        oSql.AppendLine("      ,Nm_Gerente")
        oSql.AppendLine("      ,Vl_LimiteChequeEsp")
        oSql.AppendLine("      ,Ic_UtilizaChequeTroco)")
        oSql.AppendLine("WHERE  Cd_Agencia = @Cd_Agencia")
        oSql.AppendLine("       And Cd_Banco = @Cd_Banco")
        oSql.AppendLine("       And Cd_Conta = @Cd_Conta")
        oSql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return oSql.ToString

    End Function

    ''' <summary>
    ''' Records the current row count of ConBan in the CheckSumTabela entry named 'ConBan'. If no
    ''' such entry exists, the update affects no rows and nothing is stored.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String


        Dim oSql = New System.Text.StringBuilder


        oSql.AppendLine("UPDATE CheckSumTabela")
        ' Count(*) returns 0 on an empty table rather than NULL, so the stored value is 0 in that
        ' case.
        oSql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ConBan)")
        oSql.AppendLine("WHERE  Nm_Tabela = 'ConBan'")

        Return oSql.ToString

    End Function

    ''' <summary>
    ''' Returns the live row count minus the count stored by _selectUpDateCheckSumDeTabelaPAFSQL.
    ''' For example, a stored count of 5 with 6 rows present gives 1, and 0 means the counts agree.
    ''' If the 'ConBan' entry is missing, the subquery yields NULL and so does the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim oSql = New System.Text.StringBuilder


        ' The subquery must return a single value. More than one CheckSumTabela row named 'ConBan'
        ' would make SQL Server raise an error here.
        oSql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        oSql.AppendLine("                             FROM   CheckSumTabela")
        oSql.AppendLine("                            WHERE  Nm_Tabela = 'ConBan') As Qt_DiferencaCheckSum")
        oSql.AppendLine("FROM   ConBan")

        Return oSql.ToString

    End Function

    ''' <summary>
    ''' Returns the stored No_ChecksumPAF minus a freshly computed checksum for the row with the
    ''' given key codes. The result is 0 when the covered columns still match the last stored value.
    ''' A NULL stored value gives NULL, and a key matching no row returns no row at all.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String


        Dim oSql = New System.Text.StringBuilder


        ' This expression must mirror the one in _selectUpDateCheckSumDeRegistroPAFSQL exactly,
        ' including the leading literal and the column order. Any difference would make every row
        ' report a mismatch.
        oSql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_ClienteBanco")
        oSql.AppendLine("      ,Cd_ContaCMC7")
        oSql.AppendLine("      ,Cd_Telefone")
        oSql.AppendLine("      ,Dv_Agencia")
        oSql.AppendLine("      ,Dv_Conta")
        oSql.AppendLine("      ,Ic_Sincronizado")
        oSql.AppendLine("      ,Nm_Correntista")
        oSql.AppendLine("      ,Nm_Gerente")
        oSql.AppendLine("      ,Vl_LimiteChequeEsp")
        oSql.AppendLine("      ,Ic_UtilizaChequeTroco)")
        oSql.AppendLine("FROM   ConBan")
        oSql.AppendLine("WHERE  Cd_Agencia = @Cd_Agencia")
        oSql.AppendLine("       And Cd_Banco = @Cd_Banco")
        oSql.AppendLine("       And Cd_Conta = @Cd_Conta")
        oSql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return oSql.ToString

    End Function

#End Region

End Class
