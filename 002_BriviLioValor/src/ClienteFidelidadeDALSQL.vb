''' <summary>
''' Builds SQL Server command text for loyalty clients stored across ClienteFidelidade and Pessoa,
''' and returns each statement as a string. The caller runs it and adds the named parameters itself.
''' A sequence read-and-bump yields new keys. The select builders share one join from
''' ClienteFidelidade to Pessoa, GrupoCliente and optional lookup tables, and add a WHERE clause
''' only for arguments that are set. Insert, update and delete text is fixed per table, so a client
''' and its Pessoa row are written and removed by separate statements whose keys the joins expect to
''' share one number. Every select that returns No_CheckSum uses the identical FROM and join list,
''' which keeps those checksums comparable.
''' </summary>
Friend Class ClienteFidelidadeDALSQL

#Region " SQL "

    ''' <summary>
    ''' Returns two statements in one batch. The SELECT reads the counter for the Cd_Pessoa
    ''' attribute before the UPDATE adds one, so the caller gets the value held before the bump and
    ''' the next call gets the following one. Both statements filter on the same Nm_Atributo value;
    ''' changing one without the other would read one counter and advance a different one.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sqlComando As New System.Text.StringBuilder

        ' The key is built as text: the counter and Parametro.No_BD are each converted to varchar,
        ' concatenated, then converted back to integer. With counter 15 and No_BD 3 the result is
        ' '15' + '3' = '153', giving 153, not 18. The comma join puts no condition on Parametro,
        ' so each Parametro row yields one result row. The integer conversion raises an error once
        ' the joined digits exceed the int range.
        sqlComando.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        sqlComando.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        sqlComando.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")
        sqlComando.AppendLine("UPDATE SequenciadorGeral ")
        sqlComando.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sqlComando.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")

        Return sqlComando.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional CdClienteFidelidade As Int32 = 0, Optional CdGrupoCliente As Int32 = 0, Optional NmClienteFidelidade As String = "", Optional CdCgcCpf As String = "", Optional CdTelefone As String = "") As String

        Dim sqlComando As New System.Text.StringBuilder

        sqlComando.AppendLine("SELECT ")
        sqlComando.AppendLine("       ClienteFidelidade.Cd_ClienteFidelidade,")
        sqlComando.AppendLine("       ClienteFidelidade.Cd_GrupoCliente,")
        sqlComando.AppendLine("       ClienteFidelidade.Ds_CriptoSenha,")
        sqlComando.AppendLine("       ClienteFidelidade.Ds_Email,")
        sqlComando.AppendLine("       ClienteFidelidade.Ic_Sincronizado,")
        sqlComando.AppendLine("       ClienteFidelidade.Im_ClienteFidelidade,")
        sqlComando.AppendLine("       Pessoa.Cd_Pessoa,")
        sqlComando.AppendLine("       Pessoa.Nm_Pessoa,")
        sqlComando.AppendLine("       Pessoa.Cd_CgcCpf,")
        sqlComando.AppendLine("       Pessoa.Cd_IEstRg,")
        sqlComando.AppendLine("       Pessoa.Dt_fundNasc,")
        sqlComando.AppendLine("       Pessoa.Cd_Telefone,")
        sqlComando.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        sqlComando.AppendLine("       TipoLogradouro.Nm_TipoLogradouro,")
        sqlComando.AppendLine("       Pessoa.Nm_Logradouro,")
        sqlComando.AppendLine("       Pessoa.No_Imovel,")
        sqlComando.AppendLine("       Pessoa.Ds_Complemento,")
        sqlComando.AppendLine("       Pessoa.Cd_Ep,")
        sqlComando.AppendLine("       Pessoa.Cd_Cidade,")
        sqlComando.AppendLine("       Cidade.Nm_Cidade,")
        sqlComando.AppendLine("       Pessoa.Cd_UF,")
        sqlComando.AppendLine("       UF.Ds_SiglaUF,")
        sqlComando.AppendLine("       Pessoa.Cd_Bairro,")
        sqlComando.AppendLine("       Bairro.Nm_Bairro,")
        sqlComando.AppendLine("       Pessoa.No_TipoPessoa,")
        sqlComando.AppendLine("       GrupoCliente.Nm_GrupoCliente,")
        ' BINARY_CHECKSUM(*) spans every column of every table in the FROM clause, lookup tables
        ' included, so renaming a client's city or group also changes that client's checksum.
        ' _obterNoCheckSumSQLSelect computes the value over the same joins. Adding or removing a
        ' join here without matching it there makes the two values disagree.
        sqlComando.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlComando.AppendLine("FROM   ClienteFidelidade")
        ' The inner joins to Pessoa and GrupoCliente drop any client that lacks a Pessoa row whose
        ' Cd_Pessoa equals the client key, or that lacks a matching group. The left joins keep
        ' clients whose city, state, district or street type is missing and return NULL for those
        ' names.
        sqlComando.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ClienteFidelidade.Cd_ClienteFidelidade")
        sqlComando.AppendLine("        LEFT JOIN  Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        sqlComando.AppendLine("       LEFT JOIN  UF On UF.Cd_UF = Pessoa.Cd_UF")
        sqlComando.AppendLine("       LEFT JOIN  Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro ")
        sqlComando.AppendLine("       LEFT JOIN  TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        sqlComando.AppendLine("       INNER JOIN GrupoCliente On GrupoCliente.Cd_GrupoCliente = ClienteFidelidade.Cd_GrupoCliente")

        ' flagAnd starts False, so the first active filter writes WHERE and each later one writes
        ' And; any combination of filters produces valid text. For example, group 4 plus a
        ' Cd_CgcCpf value gives WHERE ClienteFidelidade.Cd_GrupoCliente=@CdGrupoCliente And
        ' Pessoa.Cd_CgcCpf=@CdCgcCpf.
        Dim flagAnd As Boolean

        ' Zero means "no filter", so a client key or group key of 0 can never be searched for
        ' through this method.
        If CdClienteFidelidade <> 0 Then
            If Not flagAnd Then
                sqlComando.AppendLine("WHERE    ")
                flagAnd = True
            Else
                sqlComando.AppendLine("         And ")
            End If
            sqlComando.AppendLine("ClienteFidelidade.Cd_ClienteFidelidade=@CdClienteFidelidade")
        End If

        If CdGrupoCliente <> 0 Then
            If Not flagAnd Then
                sqlComando.AppendLine("WHERE    ")
                flagAnd = True
            Else
                sqlComando.AppendLine("         And ")
            End If
            sqlComando.AppendLine("ClienteFidelidade.Cd_GrupoCliente=@CdGrupoCliente")
        End If


        ' The name is compared with Like, but no wildcards are added here. The caller's
        ' @NmClienteFidelidade value must carry any % it needs; a plain name matches only the
        ' whole stored name.
        If NmClienteFidelidade <> String.Empty Then
            If Not flagAnd Then
                sqlComando.AppendLine("WHERE    ")
                flagAnd = True
            Else
                sqlComando.AppendLine("         And ")
            End If
            sqlComando.AppendLine("Pessoa.Nm_Pessoa Like @NmClienteFidelidade")
        End If

        If CdCgcCpf <> String.Empty Then
            If Not flagAnd Then
                sqlComando.AppendLine("WHERE    ")
                flagAnd = True
            Else
                sqlComando.AppendLine("         And ")
            End If
            sqlComando.AppendLine("Pessoa.Cd_CgcCpf=@CdCgcCpf")
        End If


        If CdTelefone <> String.Empty Then
            If Not flagAnd Then
                sqlComando.AppendLine("WHERE    ")
                flagAnd = True
            Else
                sqlComando.AppendLine("         And ")
            End If
            ' Unlike the name filter, the phone value is wrapped in % on both sides inside the
            ' SQL, so the caller passes bare digits. @CdTelefone = '3456' matches a stored
            ' '11934567890'.
            sqlComando.AppendLine("Pessoa.Cd_Telefone Like '%' + @CdTelefone + '%'")
        End If

        Return sqlComando.ToString

    End Function

    ''' <summary>
    ''' A narrower form of _consultarSQLSelect that returns the same columns in the same order over
    ''' the same joins, with only the key filter and an exact Cd_CgcCpf filter. With both arguments
    ''' at their defaults it returns every client; with both set, both must match.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(Optional CdClienteFidelidade As Int32 = 0, Optional CdCgcCpf As String = "") As String

        Dim sqlComando As New System.Text.StringBuilder

        sqlComando.AppendLine("SELECT ")
        sqlComando.AppendLine("       ClienteFidelidade.Cd_ClienteFidelidade,")
        sqlComando.AppendLine("       ClienteFidelidade.Cd_GrupoCliente,")
        sqlComando.AppendLine("       ClienteFidelidade.Ds_CriptoSenha,")
        sqlComando.AppendLine("       ClienteFidelidade.Ds_Email,")
        sqlComando.AppendLine("       ClienteFidelidade.Ic_Sincronizado,")
        sqlComando.AppendLine("       ClienteFidelidade.Im_ClienteFidelidade,")
        sqlComando.AppendLine("       Pessoa.Cd_Pessoa,")
        sqlComando.AppendLine("       Pessoa.Nm_Pessoa,")
        sqlComando.AppendLine("       Pessoa.Cd_CgcCpf,")
        sqlComando.AppendLine("       Pessoa.Cd_IEstRg,")
        sqlComando.AppendLine("       Pessoa.Dt_fundNasc,")
        sqlComando.AppendLine("       Pessoa.Cd_Telefone,")
        sqlComando.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        sqlComando.AppendLine("       TipoLogradouro.Nm_TipoLogradouro,")
        sqlComando.AppendLine("       Pessoa.Nm_Logradouro,")
        sqlComando.AppendLine("       Pessoa.No_Imovel,")
        sqlComando.AppendLine("       Pessoa.Ds_Complemento,")
        sqlComando.AppendLine("       Pessoa.Cd_Ep,")
        sqlComando.AppendLine("       Pessoa.Cd_Cidade,")
        sqlComando.AppendLine("       Cidade.Nm_Cidade,")
        sqlComando.AppendLine("       Pessoa.Cd_UF,")
        sqlComando.AppendLine("       UF.Ds_SiglaUF,")
        sqlComando.AppendLine("       Pessoa.Cd_Bairro,")
        sqlComando.AppendLine("       Bairro.Nm_Bairro,")
        sqlComando.AppendLine("       Pessoa.No_TipoPessoa,")
        sqlComando.AppendLine("       GrupoCliente.Nm_GrupoCliente,")
        sqlComando.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlComando.AppendLine("FROM   ClienteFidelidade")
        sqlComando.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ClienteFidelidade.Cd_ClienteFidelidade")
        sqlComando.AppendLine("        LEFT JOIN  Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        sqlComando.AppendLine("       LEFT JOIN  UF On UF.Cd_UF = Pessoa.Cd_UF")
        sqlComando.AppendLine("       LEFT JOIN  Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro ")
        sqlComando.AppendLine("       LEFT JOIN  TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        sqlComando.AppendLine("       INNER JOIN GrupoCliente On GrupoCliente.Cd_GrupoCliente = ClienteFidelidade.Cd_GrupoCliente")

        Dim flagAnd As Boolean

        If CdClienteFidelidade <> 0 Then
            If Not flagAnd Then
                sqlComando.AppendLine("WHERE    ")
                flagAnd = True
            Else
                sqlComando.AppendLine("         And ")
            End If
            sqlComando.AppendLine("ClienteFidelidade.Cd_ClienteFidelidade=@CdClienteFidelidade")
        End If

        ' This is an exact match, unlike the Like filters in _consultarSQLSelect. The space before
        ' = makes no difference to the SQL.
        If CdCgcCpf <> String.Empty Then
            If Not flagAnd Then
                sqlComando.AppendLine("WHERE    ")
                flagAnd = True
            Else
                sqlComando.AppendLine("         And ")
            End If
            sqlComando.AppendLine("Pessoa.Cd_CgcCpf =@CdCgcCpf")
        End If


        Return sqlComando.ToString

    End Function

    ''' <summary>
    ''' Reads only ClienteFidelidade columns, with no joins. It therefore finds a client row even
    ''' when its Pessoa or group row is missing, which the joined selects would not. With 0 it adds
    ''' no WHERE and returns every client row.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdClienteFidelidade As Int32) As String

        Dim sqlComando As New System.Text.StringBuilder

        sqlComando.AppendLine("SELECT ")
        sqlComando.AppendLine("       ClienteFidelidade.Cd_ClienteFidelidade,")
        sqlComando.AppendLine("       ClienteFidelidade.Cd_GrupoCliente,")
        sqlComando.AppendLine("       ClienteFidelidade.Ds_CriptoSenha,")
        sqlComando.AppendLine("       ClienteFidelidade.Ds_Email,")
        sqlComando.AppendLine("       ClienteFidelidade.Ic_Sincronizado,")
        sqlComando.AppendLine("       ClienteFidelidade.Im_ClienteFidelidade")
        sqlComando.AppendLine("FROM   ClienteFidelidade")

        ' The same WHERE/And pattern is used here, but with a single possible filter it never
        ' writes And.
        Dim flagAnd As Boolean

        If CdClienteFidelidade <> 0 Then
            If Not flagAnd Then
                sqlComando.AppendLine("WHERE    ")
                flagAnd = True
            Else
                sqlComando.AppendLine("         And ")
            End If
            sqlComando.AppendLine("ClienteFidelidade.Cd_ClienteFidelidade=@CdClienteFidelidade")
        End If

        Return sqlComando.ToString

    End Function

    ''' <summary>
    ''' Returns only the checksum for one client, computed over the exact FROM and join list of the
    ''' full selects. Comparing the result with a No_CheckSum read earlier indicates whether any
    ''' joined column changed in between. With 0 it returns one checksum per client.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdClienteFidelidade As Int32) As String

        Dim sqlComando As New System.Text.StringBuilder

        sqlComando.AppendLine("SELECT ")
        sqlComando.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlComando.AppendLine("FROM   ClienteFidelidade")
        sqlComando.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ClienteFidelidade.Cd_ClienteFidelidade")
        sqlComando.AppendLine("        LEFT JOIN  Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        sqlComando.AppendLine("       LEFT JOIN  UF On UF.Cd_UF = Pessoa.Cd_UF")
        sqlComando.AppendLine("       LEFT JOIN  Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro ")
        sqlComando.AppendLine("       LEFT JOIN  TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        sqlComando.AppendLine("       INNER JOIN GrupoCliente On GrupoCliente.Cd_GrupoCliente = ClienteFidelidade.Cd_GrupoCliente")

        Dim flagAnd As Boolean

        If CdClienteFidelidade <> 0 Then
            If Not flagAnd Then
                sqlComando.AppendLine("WHERE    ")
                flagAnd = True
            Else
                sqlComando.AppendLine("         And ")
            End If
            sqlComando.AppendLine("ClienteFidelidade.Cd_ClienteFidelidade=@CdClienteFidelidade")
        End If

        Return sqlComando.ToString

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim sqlComando As New System.Text.StringBuilder

        sqlComando.AppendLine("INSERT INTO ClienteFidelidade")
        sqlComando.AppendLine("           (Cd_ClienteFidelidade")
        sqlComando.AppendLine("           ,Cd_GrupoCliente")
        sqlComando.AppendLine("           ,Ds_CriptoSenha")
        sqlComando.AppendLine("           ,Ds_Email")
        sqlComando.AppendLine("           ,Ic_Sincronizado")
        sqlComando.AppendLine("           ,Im_ClienteFidelidade)")
        sqlComando.AppendLine("VALUES")
        sqlComando.AppendLine("           (@Cd_ClienteFidelidade")
        sqlComando.AppendLine("           ,@Cd_GrupoCliente")
        sqlComando.AppendLine("           ,@Ds_CriptoSenha")
        sqlComando.AppendLine("           ,@Ds_Email")
        sqlComando.AppendLine("           ,@Ic_Sincronizado")
        sqlComando.AppendLine("           ,@Im_ClienteFidelidade)")

        Return sqlComando.ToString

    End Function

    ''' <summary>
    ''' Rewrites every non-key column from parameters, so any value meant to stay unchanged must
    ''' still be passed. The key appears only in the WHERE and is never changed. A key that matches
    ''' no row updates nothing and raises no error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sqlComando As New System.Text.StringBuilder

        sqlComando.AppendLine("Update ClienteFidelidade")
        sqlComando.AppendLine("SET    Cd_GrupoCliente = @Cd_GrupoCliente")
        sqlComando.AppendLine("      ,Ds_CriptoSenha = @Ds_CriptoSenha")
        sqlComando.AppendLine("      ,Ds_Email = @Ds_Email")
        sqlComando.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sqlComando.AppendLine("      ,Im_ClienteFidelidade =@Im_ClienteFidelidade")
        sqlComando.AppendLine("WHERE  Cd_ClienteFidelidade = @Cd_ClienteFidelidade")

        Return sqlComando.ToString

    End Function

    ''' <summary>
    ''' Removes only the ClienteFidelidade row. The Pessoa row with the same number stays until
    ''' _consultarPessoaSQLDelete is run for it.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sqlComando As New System.Text.StringBuilder

        sqlComando.AppendLine("DELETE ")
        sqlComando.AppendLine("FROM   ClienteFidelidade")
        sqlComando.AppendLine("WHERE  Cd_ClienteFidelidade = @Cd_ClienteFidelidade")

        Return sqlComando.ToString

    End Function

    Friend Shared Function SelecClienteFidelidadePeloCgcCpfSQL(CdCgcCpf As String) As String

        Dim sqlComando As New System.Text.StringBuilder

        sqlComando.AppendLine("SELECT ")
        sqlComando.AppendLine("       ClienteFidelidade.Cd_ClienteFidelidade,")
        sqlComando.AppendLine("       ClienteFidelidade.Cd_GrupoCliente,")
        sqlComando.AppendLine("       ClienteFidelidade.Ds_CriptoSenha,")
        sqlComando.AppendLine("       ClienteFidelidade.Ds_Email,")
        sqlComando.AppendLine("       ClienteFidelidade.Ic_Sincronizado,")
        sqlComando.AppendLine("       ClienteFidelidade.Im_ClienteFidelidade,")
        sqlComando.AppendLine("       Pessoa.Nm_Pessoa,")
        sqlComando.AppendLine("       Pessoa.Cd_CgcCpf,")
        sqlComando.AppendLine("       Pessoa.Cd_IEstRg,")
        sqlComando.AppendLine("       Pessoa.Dt_fundNasc,")
        sqlComando.AppendLine("       Pessoa.Cd_Telefone,")
        sqlComando.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        sqlComando.AppendLine("       TipoLogradouro.Nm_TipoLogradouro,")
        sqlComando.AppendLine("       Pessoa.Nm_Logradouro,")
        sqlComando.AppendLine("       Pessoa.No_Imovel,")
        sqlComando.AppendLine("       Pessoa.Ds_Complemento,")
        sqlComando.AppendLine("       Pessoa.Cd_Ep,")
        sqlComando.AppendLine("       Pessoa.Cd_Cidade,")
        sqlComando.AppendLine("       Cidade.Nm_Cidade,")
        sqlComando.AppendLine("       Pessoa.Cd_UF,")
        sqlComando.AppendLine("       UF.Ds_SiglaUF,")
        sqlComando.AppendLine("       Pessoa.Cd_Bairro,")
        sqlComando.AppendLine("       Bairro.Nm_Bairro,")
        sqlComando.AppendLine("       Pessoa.No_TipoPessoa,")
        sqlComando.AppendLine("       GrupoCliente.Nm_GrupoCliente,")
        sqlComando.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlComando.AppendLine("FROM   ClienteFidelidade")
        sqlComando.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ClienteFidelidade.Cd_ClienteFidelidade")
        sqlComando.AppendLine("       LEFT JOIN  Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        sqlComando.AppendLine("       LEFT JOIN  UF On UF.Cd_UF = Pessoa.Cd_UF")
        sqlComando.AppendLine("       LEFT JOIN  Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro ")
        sqlComando.AppendLine("       LEFT JOIN  TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        sqlComando.AppendLine("       INNER JOIN GrupoCliente On GrupoCliente.Cd_GrupoCliente = ClienteFidelidade.Cd_GrupoCliente")

        Dim flagAnd As Boolean

        If CdCgcCpf <> String.Empty Then
            If Not flagAnd Then
                sqlComando.AppendLine("WHERE    ")
                flagAnd = True
            Else
                sqlComando.AppendLine("         And ")
            End If
            sqlComando.AppendLine("Pessoa.Cd_CgcCpf =@CdCgcCpf")
        End If

        Return sqlComando.ToString

    End Function

    ''' <summary>
    ''' Maps a card identifier to a client key by joining CartaoRfId on Cd_Pessoa. The result has
    ''' one row per matching card row, and none when the identifier is unknown or its person has no
    ''' ClienteFidelidade row.
    ''' </summary>
    Friend Shared Function _obterClienteFidelidadeSQL() As String

        Dim sqlComando As New System.Text.StringBuilder

        sqlComando.AppendLine("Select ClienteFidelidade.Cd_ClienteFidelidade")
        sqlComando.AppendLine("From   ClienteFidelidade")
        sqlComando.AppendLine("INNER  JOIN CartaoRfId On CartaoRfId.Cd_Pessoa = ClienteFidelidade.Cd_ClienteFidelidade")
        sqlComando.AppendLine("Where  CartaoRfId.Ds_IdentificadorCartao = @DsIdentificadorRfidCliente")
        sqlComando.AppendLine("")

        Return sqlComando.ToString

    End Function

#Region " Pessoa "

    ''' <summary>
    ''' Writes every listed Pessoa column, including the second address set whose names end in Cob,
    ''' so all thirty parameters must be added even when empty. Each parameter name is its column
    ''' name with an @ prefix, and Cd_Pessoa comes from the caller.
    ''' </summary>
    Friend Shared Function _consultarPessoaSQLInsert() As String

        Dim sqlComando As New System.Text.StringBuilder

        sqlComando.AppendLine("INSERT INTO Pessoa")
        sqlComando.AppendLine("           (Cd_Pessoa")
        sqlComando.AppendLine("           ,Cd_Bairro")
        sqlComando.AppendLine("           ,Cd_BairroCob")
        sqlComando.AppendLine("           ,Cd_CgcCpf")
        sqlComando.AppendLine("           ,Cd_Cidade")
        sqlComando.AppendLine("           ,Cd_CidadeCob")
        sqlComando.AppendLine("           ,Cd_Ep")
        sqlComando.AppendLine("           ,Cd_EpCob")
        sqlComando.AppendLine("           ,Cd_IEstRg")
        sqlComando.AppendLine("           ,Cd_IMunicipal")
        sqlComando.AppendLine("           ,Cd_TipoLogradouro")
        sqlComando.AppendLine("           ,Cd_TipoLogradouroCob")
        sqlComando.AppendLine("           ,Cd_Telefone")
        sqlComando.AppendLine("           ,Cd_UF")
        sqlComando.AppendLine("           ,Cd_UfCob")
        sqlComando.AppendLine("           ,Ds_Complemento")
        sqlComando.AppendLine("           ,Ds_ComplementoCob")
        sqlComando.AppendLine("           ,Dt_FundNasc")
        sqlComando.AppendLine("           ,Dt_Inclusao")
        sqlComando.AppendLine("           ,Fl_IssRetido")
        sqlComando.AppendLine("           ,Ic_Sincronizado")
        sqlComando.AppendLine("           ,Nm_Fantasia")
        sqlComando.AppendLine("           ,Nm_Filiacao")
        sqlComando.AppendLine("           ,Nm_Pessoa")
        sqlComando.AppendLine("           ,No_ChecksumPAF")
        sqlComando.AppendLine("           ,No_Imovel")
        sqlComando.AppendLine("           ,No_ImovelCob")
        sqlComando.AppendLine("           ,No_TipoPessoa")
        sqlComando.AppendLine("           ,Nm_Logradouro")
        sqlComando.AppendLine("           ,Nm_LogradouroCob)")
        sqlComando.AppendLine("VALUES")
        sqlComando.AppendLine("           (@Cd_Pessoa")
        sqlComando.AppendLine("           ,@Cd_Bairro")
        sqlComando.AppendLine("           ,@Cd_BairroCob")
        sqlComando.AppendLine("           ,@Cd_CgcCpf")
        sqlComando.AppendLine("           ,@Cd_Cidade")
        sqlComando.AppendLine("           ,@Cd_CidadeCob")
        sqlComando.AppendLine("           ,@Cd_Ep")
        sqlComando.AppendLine("           ,@Cd_EpCob")
        sqlComando.AppendLine("           ,@Cd_IEstRg")
        sqlComando.AppendLine("           ,@Cd_IMunicipal")
        sqlComando.AppendLine("           ,@Cd_TipoLogradouro")
        sqlComando.AppendLine("           ,@Cd_TipoLogradouroCob")
        sqlComando.AppendLine("           ,@Cd_Telefone")
        sqlComando.AppendLine("           ,@Cd_UF")
        sqlComando.AppendLine("           ,@Cd_UfCob")
        sqlComando.AppendLine("           ,@Ds_Complemento")
        sqlComando.AppendLine("           ,@Ds_ComplementoCob")
        sqlComando.AppendLine("           ,@Dt_FundNasc")
        sqlComando.AppendLine("           ,@Dt_Inclusao")
        sqlComando.AppendLine("           ,@Fl_IssRetido")
        sqlComando.AppendLine("           ,@Ic_Sincronizado")
        sqlComando.AppendLine("           ,@Nm_Fantasia")
        sqlComando.AppendLine("           ,@Nm_Filiacao")
        sqlComando.AppendLine("           ,@Nm_Pessoa")
        sqlComando.AppendLine("           ,@No_ChecksumPAF")
        sqlComando.AppendLine("           ,@No_Imovel")
        sqlComando.AppendLine("           ,@No_ImovelCob")
        sqlComando.AppendLine("           ,@No_TipoPessoa")
        sqlComando.AppendLine("           ,@Nm_Logradouro")
        sqlComando.AppendLine("           ,@Nm_LogradouroCob)")

        Return sqlComando.ToString

    End Function

    ''' <summary>
    ''' Overwrites every listed Pessoa column except Cd_Pessoa, Dt_Inclusao included. The caller
    ''' must pass the stored inclusion date and any other untouched values to keep them.
    ''' </summary>
    Friend Shared Function _consultarPessoaSQLUpdate() As String

        Dim sqlComando As New System.Text.StringBuilder

        sqlComando.AppendLine("Update Pessoa")
        sqlComando.AppendLine("SET    Cd_Bairro = @Cd_Bairro")
        sqlComando.AppendLine("      ,Cd_BairroCob = @Cd_BairroCob")
        sqlComando.AppendLine("      ,Cd_CgcCpf = @Cd_CgcCpf")
        sqlComando.AppendLine("      ,Cd_Cidade = @Cd_Cidade")
        sqlComando.AppendLine("      ,Cd_CidadeCob = @Cd_CidadeCob")
        sqlComando.AppendLine("      ,Cd_Ep = @Cd_Ep")
        sqlComando.AppendLine("      ,Cd_EpCob = @Cd_EpCob")
        sqlComando.AppendLine("      ,Cd_IEstRg = @Cd_IEstRg")
        sqlComando.AppendLine("      ,Cd_IMunicipal = @Cd_IMunicipal")
        sqlComando.AppendLine("      ,Cd_TipoLogradouro = @Cd_TipoLogradouro")
        sqlComando.AppendLine("      ,Cd_TipoLogradouroCob = @Cd_TipoLogradouroCob")
        sqlComando.AppendLine("      ,Cd_Telefone = @Cd_Telefone")
        sqlComando.AppendLine("      ,Cd_UF = @Cd_UF")
        sqlComando.AppendLine("      ,Cd_UfCob = @Cd_UfCob")
        sqlComando.AppendLine("      ,Ds_Complemento = @Ds_Complemento")
        sqlComando.AppendLine("      ,Ds_ComplementoCob = @Ds_ComplementoCob")
        sqlComando.AppendLine("      ,Dt_FundNasc = @Dt_FundNasc")
        sqlComando.AppendLine("      ,Dt_Inclusao = @Dt_Inclusao")
        sqlComando.AppendLine("      ,Fl_IssRetido = @Fl_IssRetido")
        sqlComando.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sqlComando.AppendLine("      ,Nm_Fantasia = @Nm_Fantasia")
        sqlComando.AppendLine("      ,Nm_Filiacao = @Nm_Filiacao")
        sqlComando.AppendLine("      ,Nm_Pessoa = @Nm_Pessoa")
        sqlComando.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        sqlComando.AppendLine("      ,No_Imovel = @No_Imovel")
        sqlComando.AppendLine("      ,No_ImovelCob = @No_ImovelCob")
        sqlComando.AppendLine("      ,No_TipoPessoa = @No_TipoPessoa")
        sqlComando.AppendLine("      ,Nm_Logradouro =@Nm_Logradouro")
        sqlComando.AppendLine("      ,Nm_LogradouroCob =@Nm_LogradouroCob")
        sqlComando.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")

        Return sqlComando.ToString

    End Function

    ''' <summary>
    ''' Deletes a Pessoa row by key. A ClienteFidelidade row with the same number is left in place
    ''' and drops out of the joined selects, because they require the Pessoa row.
    ''' </summary>
    Friend Shared Function _consultarPessoaSQLDelete() As String

        Dim sqlComando As New System.Text.StringBuilder

        sqlComando.AppendLine("DELETE ")
        sqlComando.AppendLine("FROM   Pessoa")
        sqlComando.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")

        Return sqlComando.ToString

    End Function

    ''' <summary>
    ''' Checks for a Pessoa row by key alone. With 0 it adds no WHERE and lists every person's key,
    ''' so a caller testing for one row must pass a non-zero key.
    ''' </summary>
    Friend Shared Function _existePessoaSQLSelect(ByRef CdPessoa As Int32) As String

        Dim sqlComando As New System.Text.StringBuilder

        sqlComando.AppendLine("SELECT ")
        sqlComando.AppendLine("       Pessoa.Cd_Pessoa")
        sqlComando.AppendLine("FROM   Pessoa")

        Dim flagAnd As Boolean

        If CdPessoa <> 0 Then
            If Not flagAnd Then
                sqlComando.AppendLine("WHERE    ")
                flagAnd = True
            Else
                sqlComando.AppendLine("         And ")
            End If
            sqlComando.AppendLine("Pessoa.Cd_Pessoa=@CdPessoa")
        End If

        Return sqlComando.ToString

    End Function


#End Region

#End Region

End Class
