Friend Class TransportadorDALSQL

#Region "Identificador"
    ''' <summary>
    ''' Returns one batch that reads the current sequence value and then increments it inside a
    ''' single transaction, so the caller gets a result set with one No_Sequencial column per row
    ''' read. The value returned is the one before the increment.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim strSQL As New Text.StringBuilder

        ' The explicit transaction keeps the locks taken by the SELECT until COMMIT, so the read
        ' and the increment act as one step.
        strSQL.AppendLine("BEGIN TRANSACTION")
        ' Builds the number by text concatenation, not by arithmetic. For example, No_Sequencial
        ' 15 and Parametro.No_BD 3 give '15' + '3' = '153', which converts to 153. If the joined
        ' text is longer than the integer range allows, the Convert fails and no value comes back.
        strSQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' UPDLOCK with HOLDLOCK makes a second caller running the same batch wait at this read
        ' until the first commits, so two callers cannot read the same sequence value. Parametro
        ' has no join condition, so each of its rows is paired with the sequencer row.
        strSQL.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
        strSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")
        ' The increment runs after the read, so the next caller receives the following number. For
        ' example, a read of 15 leaves 16 stored.
        strSQL.AppendLine("UPDATE SequenciadorGeral ")
        strSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        strSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")
        strSQL.AppendLine("COMMIT TRANSACTION")

        Return strSQL.ToString
    End Function
#End Region

#Region " Métodos Privados "

    ''' <summary>
    ''' Builds the general Transportador search, adding one predicate for each argument that holds a
    ''' value. With all defaults it has no WHERE clause and returns every Transportador that has a
    ''' Pessoa row.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoa As Integer = Nothing, Optional ByVal CdCgcCpf As String = "", Optional ByVal NmPessoa As String = "") As String
        Dim strSQL As New Text.StringBuilder
        ' Starts False, so the first active filter writes WHERE and any later filter writes And.
        ' Passing both CdPessoa 7 and NmPessoa 'A%' yields WHERE Transportador.Cd_Pessoa=@CdPessoa
        ' And Pessoa.Nm_Pessoa LIKE @NmPessoa.
        Dim blnWhere As Boolean

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       Transportador.Cd_Pessoa,")
        strSQL.AppendLine("       Transportador.Ic_Sincronizado,")
        strSQL.AppendLine("       Transportador.No_RNTRC,")
        strSQL.AppendLine("       Transportador.No_TipoProprietario,")

        ' The CASE has no ELSE, so any No_TipoProprietario other than 0, 1 or 2 comes back as NULL
        ' in Ds_TipoProprietario.
        strSQL.AppendLine("       Case Transportador.No_TipoProprietario When 0 Then 'TAC AGREGADO'")
        strSQL.AppendLine("                                              When 1 Then 'TAC INDEPENDENTE'")
        strSQL.AppendLine("                                              When 2 Then 'OUTROS'")
        strSQL.AppendLine("       End As Ds_TipoProprietario,")

        strSQL.AppendLine("       Pessoa.Nm_Pessoa,")
        strSQL.AppendLine("       Pessoa.Cd_Pessoa,")
        strSQL.AppendLine("       Pessoa.Nm_Fantasia,")
        strSQL.AppendLine("       Pessoa.Cd_CgcCpf,")
        strSQL.AppendLine("       Pessoa.Cd_Ep,")
        strSQL.AppendLine("       Pessoa.Cd_IEstRg,")
        strSQL.AppendLine("       Pessoa.Cd_Telefone,")
        strSQL.AppendLine("       Pessoa.No_TipoPessoa,")

        ' The CASE has no ELSE, so a No_TipoPessoa outside 0 to 3 gives NULL in Ds_TipoPessoa.
        strSQL.AppendLine("       Case Pessoa.No_TipoPessoa When 0 Then 'NENHUM'")
        strSQL.AppendLine("                                 When 1 Then 'FISICA'")
        strSQL.AppendLine("                                 When 2 Then 'JURIDICA'")
        strSQL.AppendLine("                                 When 1 Then 'FISICA'")
        strSQL.AppendLine("                                 When 3 Then 'PRODUTORRURAL'")
        strSQL.AppendLine("       End As Ds_TipoPessoa,")

        strSQL.AppendLine("       Pessoa.Dt_FundNasc,")
        strSQL.AppendLine("       Pessoa.Nm_Fantasia,")
        strSQL.AppendLine("       Pessoa.Nm_Filiacao,")
        strSQL.AppendLine("       Pessoa.No_Imovel,")
        strSQL.AppendLine("       Pessoa.Cd_Bairro,")
        strSQL.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        strSQL.AppendLine("       Pessoa.Cd_UF,")
        strSQL.AppendLine("       Pessoa.Cd_Cidade,")
        strSQL.AppendLine("       Pessoa.Dt_Inclusao,")
        strSQL.AppendLine("       Pessoa.Nm_Logradouro,")
        strSQL.AppendLine("       Pessoa.Ds_Complemento,")
        strSQL.AppendLine("       Pessoa.Nm_Filiacao,")
        strSQL.AppendLine("       Pessoa.Ds_PontoDeReferencia,")
        strSQL.AppendLine("       UF.Ds_SiglaUF,")
        strSQL.AppendLine("       Cidade.Nm_Cidade,")
        strSQL.AppendLine("       Pessoa.Nm_Logradouro,")
        strSQL.AppendLine("       Bairro.Nm_Bairro,")
        ' In SQL Server, BINARY_CHECKSUM(*) hashes every column of every table in the FROM and
        ' joins, not only the columns listed above. A change in the Pessoa, UF, Cidade, Bairro or
        ' TipoLogradouro row therefore also changes No_CheckSum.
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   Transportador")

        ' The INNER JOIN drops any Transportador whose Cd_Pessoa has no Pessoa row. The LEFT JOINs
        ' keep the row and return NULL names when a lookup code has no match.
        strSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Transportador.Cd_Pessoa")
        strSQL.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        strSQL.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        strSQL.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        strSQL.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")

        ' For an Integer, comparing with Nothing is comparing with 0. A CdPessoa of 0, including
        ' the default, adds no filter.
        If Not CdPessoa = Nothing Then
            If blnWhere = False Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Transportador.Cd_Pessoa=@CdPessoa")
        End If

        ' An empty CdCgcCpf, the default, adds no filter. Append rather than AppendLine puts WHERE
        ' and the predicate on one line; SQL Server reads either form the same way.
        If Not CdCgcCpf = String.Empty Then
            If blnWhere = False Then
                strSQL.Append("WHERE    ")
                blnWhere = True
            Else
                strSQL.Append("          And ")
            End If
            strSQL.AppendLine("Pessoa.Cd_CgcCpf=@CdCgcCpf")
        End If

        ' The LIKE uses the parameter as given and adds no wildcards here. To match on part of a
        ' name, the caller must put % or _ into the @NmPessoa value.
        If Not NmPessoa = String.Empty Then
            If blnWhere = False Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("        And  ")
            End If
            strSQL.AppendLine("Pessoa.Nm_Pessoa LIKE @NmPessoa")
        End If

        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Builds the same column list and joins as _consultarSQLSelect but filters only by CdPessoa,
    ''' so it returns at most the rows for that key. A 0 argument leaves the query unfiltered.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoa As Integer) As String
        Dim strSQL As New Text.StringBuilder
        Dim blnWhere As Boolean

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       Transportador.Cd_Pessoa,")
        strSQL.AppendLine("       Transportador.Ic_Sincronizado,")
        strSQL.AppendLine("       Transportador.No_RNTRC,")
        strSQL.AppendLine("       Transportador.No_TipoProprietario,")

        strSQL.AppendLine("       Case Transportador.No_TipoProprietario When 0 Then 'TAC AGREGADO'")
        strSQL.AppendLine("                                              When 1 Then 'TAC INDEPENDENTE'")
        strSQL.AppendLine("                                              When 2 Then 'OUTROS'")
        strSQL.AppendLine("       End As Ds_TipoProprietario,")

        strSQL.AppendLine("       Pessoa.Nm_Pessoa,")
        strSQL.AppendLine("       Pessoa.Cd_Pessoa,")
        strSQL.AppendLine("       Pessoa.Nm_Fantasia,")
        strSQL.AppendLine("       Pessoa.Cd_CgcCpf,")
        strSQL.AppendLine("       Pessoa.Cd_Ep,")
        strSQL.AppendLine("       Pessoa.Cd_IEstRg,")
        strSQL.AppendLine("       Pessoa.Cd_Telefone,")
        strSQL.AppendLine("       Pessoa.No_TipoPessoa,")

        strSQL.AppendLine("       Case Pessoa.No_TipoPessoa When 0 Then 'NENHUM'")
        strSQL.AppendLine("                                 When 1 Then 'FISICA'")
        strSQL.AppendLine("                                 When 2 Then 'JURIDICA'")
        strSQL.AppendLine("                                 When 1 Then 'FISICA'")
        strSQL.AppendLine("                                 When 3 Then 'PRODUTORRURAL'")
        strSQL.AppendLine("       End As Ds_TipoPessoa,")

        strSQL.AppendLine("       Pessoa.Dt_FundNasc,")
        strSQL.AppendLine("       Pessoa.Nm_Fantasia,")
        strSQL.AppendLine("       Pessoa.Nm_Filiacao,")
        strSQL.AppendLine("       Pessoa.No_Imovel,")
        strSQL.AppendLine("       Pessoa.Cd_Bairro,")
        strSQL.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        strSQL.AppendLine("       Pessoa.Cd_UF,")
        strSQL.AppendLine("       Pessoa.Cd_Cidade,")
        strSQL.AppendLine("       Pessoa.Dt_Inclusao,")
        strSQL.AppendLine("       Pessoa.Nm_Logradouro,")
        strSQL.AppendLine("       Pessoa.Ds_Complemento,")
        strSQL.AppendLine("       Pessoa.Nm_Filiacao,")
        strSQL.AppendLine("       Pessoa.Ds_PontoDeReferencia,")
        strSQL.AppendLine("       UF.Ds_SiglaUF,")
        strSQL.AppendLine("       Cidade.Nm_Cidade,")
        strSQL.AppendLine("       Pessoa.Nm_Logradouro,")
        strSQL.AppendLine("       Bairro.Nm_Bairro,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   Transportador")

        strSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Transportador.Cd_Pessoa")
        strSQL.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        strSQL.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        strSQL.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        strSQL.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")

        If Not CdPessoa = Nothing Then
            If blnWhere = False Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Transportador.Cd_Pessoa=@CdPessoa")
        End If

        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Selects only Transportador's own columns with no joins, so a row comes back exactly when
    ''' Transportador holds the key, whether or not a Pessoa row exists. A 0 argument returns every
    ''' Transportador row.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoa As Integer) As String
        Dim strSQL As New Text.StringBuilder
        Dim blnWhere As Boolean

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       Transportador.Cd_Pessoa,")
        strSQL.AppendLine("       Transportador.Ic_Sincronizado,")
        strSQL.AppendLine("       Transportador.No_RNTRC,")
        strSQL.AppendLine("       Transportador.No_TipoProprietario")
        strSQL.AppendLine("FROM   Transportador")

        If Not CdPessoa = Nothing Then
            If blnWhere = False Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Transportador.Cd_Pessoa=@CdPessoa")
        End If

        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Recomputes only No_CheckSum over the same FROM and joins as _consultarSQLSelect and
    ''' _obterSQLSelect. For the same key, an unchanged set of rows gives the same value as an
    ''' earlier read, so a difference shows that some joined row was changed since then.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoa As Integer) As String
        Dim strSQL As New Text.StringBuilder
        Dim blnWhere As Boolean

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   Transportador")

        strSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Transportador.Cd_Pessoa")
        strSQL.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        strSQL.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        strSQL.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        strSQL.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")

        If Not CdPessoa = Nothing Then
            If blnWhere = False Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Transportador.Cd_Pessoa=@CdPessoa")
        End If

        Return strSQL.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim strSQL As New Text.StringBuilder

        strSQL.AppendLine("INSERT INTO Transportador")
        strSQL.AppendLine("           (Cd_Pessoa")
        strSQL.AppendLine("           ,Ic_Sincronizado")
        strSQL.AppendLine("           ,No_RNTRC")
        strSQL.AppendLine("           ,No_TipoProprietario)")
        strSQL.AppendLine("VALUES")
        strSQL.AppendLine("           (@Cd_Pessoa")
        strSQL.AppendLine("           ,@Ic_Sincronizado")
        strSQL.AppendLine("           ,@No_RNTRC")
        strSQL.AppendLine("           ,@No_TipoProprietario)")

        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Cd_Pessoa is used only to find the row and is never changed. An unknown key updates zero
    ''' rows without an error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim strSQL As New Text.StringBuilder

        strSQL.AppendLine("Update Transportador")
        strSQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        strSQL.AppendLine("      ,No_RNTRC = @No_RNTRC")
        strSQL.AppendLine("      ,No_TipoProprietario = @No_TipoProprietario")
        strSQL.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")
        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Removes only the Transportador row. The Pessoa row with the same key stays unless
    ''' _consultarPessoaSQLDelete is also run.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim strSQL As New Text.StringBuilder

        strSQL.AppendLine("DELETE ")
        strSQL.AppendLine("FROM   Transportador")
        strSQL.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")

        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Looks up a Transportador by document number with the same columns as _consultarSQLSelect. An
    ''' empty CdCgcCpf leaves out the WHERE and returns every Transportador.
    ''' </summary>
    Friend Shared Function _obterTransportadorPeloCdCgcCpfSQL(ByVal CdCgcCpf As String) As String
        Dim strSQL As New Text.StringBuilder
        Dim blnWhere As Boolean

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       Transportador.Cd_Pessoa,")
        strSQL.AppendLine("       Transportador.Ic_Sincronizado,")
        strSQL.AppendLine("       Transportador.No_RNTRC,")
        strSQL.AppendLine("       Transportador.No_TipoProprietario,")

        strSQL.AppendLine("       Case Transportador.No_TipoProprietario When 0 Then 'TAC AGREGADO'")
        strSQL.AppendLine("                                              When 1 Then 'TAC INDEPENDENTE'")
        strSQL.AppendLine("                                              When 2 Then 'OUTROS'")
        strSQL.AppendLine("       End As Ds_TipoProprietario,")

        strSQL.AppendLine("       Pessoa.Nm_Pessoa,")
        strSQL.AppendLine("       Pessoa.Cd_Pessoa,")
        strSQL.AppendLine("       Pessoa.Nm_Fantasia,")
        strSQL.AppendLine("       Pessoa.Cd_CgcCpf,")
        strSQL.AppendLine("       Pessoa.Cd_Ep,")
        strSQL.AppendLine("       Pessoa.Cd_IEstRg,")
        strSQL.AppendLine("       Pessoa.Cd_Telefone,")
        strSQL.AppendLine("       Pessoa.No_TipoPessoa,")

        strSQL.AppendLine("       Case Pessoa.No_TipoPessoa When 0 Then 'NENHUM'")
        strSQL.AppendLine("                                 When 1 Then 'FISICA'")
        strSQL.AppendLine("                                 When 2 Then 'JURIDICA'")
        strSQL.AppendLine("                                 When 1 Then 'FISICA'")
        strSQL.AppendLine("                                 When 3 Then 'PRODUTORRURAL'")
        strSQL.AppendLine("       End As Ds_TipoPessoa,")

        strSQL.AppendLine("       Pessoa.Dt_FundNasc,")
        strSQL.AppendLine("       Pessoa.Nm_Fantasia,")
        strSQL.AppendLine("       Pessoa.Nm_Filiacao,")
        strSQL.AppendLine("       Pessoa.No_Imovel,")
        strSQL.AppendLine("       Pessoa.Cd_Bairro,")
        strSQL.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        strSQL.AppendLine("       Pessoa.Cd_UF,")
        strSQL.AppendLine("       Pessoa.Cd_Cidade,")
        strSQL.AppendLine("       Pessoa.Dt_Inclusao,")
        strSQL.AppendLine("       Pessoa.Nm_Logradouro,")
        strSQL.AppendLine("       Pessoa.Ds_Complemento,")
        strSQL.AppendLine("       Pessoa.Nm_Filiacao,")
        strSQL.AppendLine("       Pessoa.Ds_PontoDeReferencia,")
        strSQL.AppendLine("       UF.Ds_SiglaUF,")
        strSQL.AppendLine("       Cidade.Nm_Cidade,")
        strSQL.AppendLine("       Pessoa.Nm_Logradouro,")
        strSQL.AppendLine("       Bairro.Nm_Bairro,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   Transportador")

        ' Pessoa is a LEFT JOIN here, unlike the INNER JOIN in the other selects. The WHERE on
        ' Pessoa.Cd_CgcCpf still discards rows with no Pessoa, because a NULL never equals the
        ' parameter.
        strSQL.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Transportador.Cd_Pessoa")
        strSQL.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        strSQL.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        strSQL.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        strSQL.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")

        If Not CdCgcCpf = String.Empty Then
            If blnWhere = False Then
                strSQL.Append("WHERE    ")
                blnWhere = True
            Else
                strSQL.Append("          And ")
            End If
            strSQL.AppendLine("Pessoa.Cd_CgcCpf=@CdCgcCpf")
        End If

        Return strSQL.ToString
    End Function

#End Region

#Region " Pessoa "

    ''' <summary>
    ''' Reads a Pessoa with its lookup names whether or not it is a Transportador. The LEFT JOIN to
    ''' Transportador adds no selected columns, but it puts the Transportador row into
    ''' BINARY_CHECKSUM(*), so that checksum also changes when the Transportador row changes.
    ''' </summary>
    Friend Shared Function _obterPessoaSQL(ByRef CdPessoa As Integer) As String
        Dim strSQL As New Text.StringBuilder
        Dim blnWhere As Boolean

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       Pessoa.Cd_Pessoa,")
        strSQL.AppendLine("       Pessoa.Cd_Bairro,")
        strSQL.AppendLine("       Pessoa.Cd_CgcCpf,")
        strSQL.AppendLine("       Pessoa.Cd_Cidade,")
        strSQL.AppendLine("       Pessoa.Cd_Ep,")
        strSQL.AppendLine("       Pessoa.Cd_IEstRg,")
        strSQL.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        strSQL.AppendLine("       Pessoa.Cd_Telefone,")
        strSQL.AppendLine("       Pessoa.Cd_UF,")
        strSQL.AppendLine("       Pessoa.Ds_Complemento,")
        strSQL.AppendLine("       Pessoa.Dt_FundNasc,")
        strSQL.AppendLine("       Pessoa.Dt_Inclusao,")
        ' Qualified with Pessoa because the joined Transportador table has an Ic_Sincronizado
        ' column of its own.
        strSQL.AppendLine("       Pessoa.Ic_Sincronizado,")
        strSQL.AppendLine("       Pessoa.Nm_Fantasia,")
        strSQL.AppendLine("       Pessoa.Nm_Filiacao,")
        strSQL.AppendLine("       Pessoa.Nm_Pessoa,")
        strSQL.AppendLine("       Pessoa.No_Imovel,")
        strSQL.AppendLine("       Pessoa.No_TipoPessoa,")
        strSQL.AppendLine("       Pessoa.Ds_PontoDeReferencia,")

        strSQL.AppendLine("       Case No_TipoPessoa When 0 Then 'NENHUM'")
        strSQL.AppendLine("                          When 1 Then 'FISICA'")
        strSQL.AppendLine("                          When 2 Then 'JURIDICA'")
        strSQL.AppendLine("                          When 1 Then 'FISICA'")
        strSQL.AppendLine("                          When 3 Then 'PRODUTORRURAL'")
        strSQL.AppendLine("       End As Ds_TipoPessoa,")

        strSQL.AppendLine("       UF.Ds_SiglaUF,")
        strSQL.AppendLine("       Cidade.Nm_Cidade,")
        strSQL.AppendLine("       Pessoa.Nm_Logradouro,")
        strSQL.AppendLine("       Bairro.Nm_Bairro,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   Pessoa")

        strSQL.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        strSQL.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        strSQL.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        strSQL.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        strSQL.AppendLine("       LEFT JOIN Transportador On Transportador.Cd_Pessoa = Pessoa.Cd_Pessoa")

        If Not CdPessoa = Nothing Then
            If blnWhere = False Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Pessoa.Cd_Pessoa=@CdPessoa")
        End If

        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Lists twenty columns and twenty matching parameters in the same order. Cd_Pessoa is supplied
    ''' by the caller, and Dt_Inclusao and Ic_Sincronizado come from parameters rather than from
    ''' defaults here.
    ''' </summary>
    Friend Shared Function _consultarPessoaSQLInsert() As String
        Dim strSQL As New Text.StringBuilder

        strSQL.AppendLine("INSERT INTO Pessoa")
        strSQL.AppendLine("           (Cd_Pessoa")
        strSQL.AppendLine("           ,Cd_Bairro")
        strSQL.AppendLine("           ,Cd_CgcCpf")
        strSQL.AppendLine("           ,Cd_Cidade")
        strSQL.AppendLine("           ,Cd_Ep")
        strSQL.AppendLine("           ,Cd_IEstRg")
        strSQL.AppendLine("           ,Cd_TipoLogradouro")
        strSQL.AppendLine("           ,Cd_Telefone")
        strSQL.AppendLine("           ,Cd_UF")
        strSQL.AppendLine("           ,Ds_Complemento")
        strSQL.AppendLine("           ,Dt_FundNasc")
        strSQL.AppendLine("           ,Dt_Inclusao")
        strSQL.AppendLine("           ,Ic_Sincronizado")
        strSQL.AppendLine("           ,Nm_Fantasia")
        strSQL.AppendLine("           ,Nm_Filiacao")
        strSQL.AppendLine("           ,Nm_Pessoa")
        strSQL.AppendLine("           ,No_Imovel")
        strSQL.AppendLine("           ,No_TipoPessoa")
        strSQL.AppendLine("           ,Nm_Logradouro")
        strSQL.AppendLine("           ,Ds_PontoDeReferencia)")
        strSQL.AppendLine("VALUES")
        strSQL.AppendLine("           (@Cd_Pessoa")
        strSQL.AppendLine("           ,@Cd_Bairro")
        strSQL.AppendLine("           ,@Cd_CgcCpf")
        strSQL.AppendLine("           ,@Cd_Cidade")
        strSQL.AppendLine("           ,@Cd_Ep")
        strSQL.AppendLine("           ,@Cd_IEstRg")
        strSQL.AppendLine("           ,@Cd_TipoLogradouro")
        strSQL.AppendLine("           ,@Cd_Telefone")
        strSQL.AppendLine("           ,@Cd_UF")
        strSQL.AppendLine("           ,@Ds_Complemento")
        strSQL.AppendLine("           ,@Dt_FundNasc")
        strSQL.AppendLine("           ,@Dt_Inclusao")
        strSQL.AppendLine("           ,@Ic_Sincronizado")
        strSQL.AppendLine("           ,@Nm_Fantasia")
        strSQL.AppendLine("           ,@Nm_Filiacao")
        strSQL.AppendLine("           ,@Nm_Pessoa")
        strSQL.AppendLine("           ,@No_Imovel")
        strSQL.AppendLine("           ,@No_TipoPessoa")
        strSQL.AppendLine("           ,@Nm_Logradouro")
        strSQL.AppendLine("           ,@Ds_PontoDeReferencia)")

        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Overwrites every column except Cd_Pessoa, including Dt_Inclusao, so the caller must pass the
    ''' stored inclusion date back to keep it unchanged. An unknown key updates zero rows.
    ''' </summary>
    Friend Shared Function _consultarPessoaSQLUpdate() As String
        Dim strSQL As New Text.StringBuilder

        strSQL.AppendLine("Update Pessoa")
        strSQL.AppendLine("SET    Cd_Bairro = @Cd_Bairro")
        strSQL.AppendLine("      ,Cd_CgcCpf = @Cd_CgcCpf")
        strSQL.AppendLine("      ,Cd_Cidade = @Cd_Cidade")
        strSQL.AppendLine("      ,Cd_Ep = @Cd_Ep")
        strSQL.AppendLine("      ,Cd_IEstRg = @Cd_IEstRg")
        strSQL.AppendLine("      ,Cd_TipoLogradouro = @Cd_TipoLogradouro")
        strSQL.AppendLine("      ,Cd_Telefone = @Cd_Telefone")
        strSQL.AppendLine("      ,Cd_UF = @Cd_UF")
        strSQL.AppendLine("      ,Ds_Complemento = @Ds_Complemento")
        strSQL.AppendLine("      ,Dt_FundNasc = @Dt_FundNasc")
        strSQL.AppendLine("      ,Dt_Inclusao = @Dt_Inclusao")
        strSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        strSQL.AppendLine("      ,Nm_Fantasia = @Nm_Fantasia")
        strSQL.AppendLine("      ,Nm_Filiacao = @Nm_Filiacao")
        strSQL.AppendLine("      ,Nm_Pessoa = @Nm_Pessoa")
        strSQL.AppendLine("      ,No_Imovel = @No_Imovel")
        strSQL.AppendLine("      ,No_TipoPessoa = @No_TipoPessoa")
        strSQL.AppendLine("      ,Nm_Logradouro =@Nm_Logradouro")
        strSQL.AppendLine("      ,Ds_PontoDeReferencia =@Ds_PontoDeReferencia")
        strSQL.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")

        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Deletes by key only. It does not touch the Transportador row that shares the same Cd_Pessoa.
    ''' </summary>
    Friend Shared Function _consultarPessoaSQLDelete() As String
        Dim strSQL As New Text.StringBuilder

        strSQL.AppendLine("DELETE ")
        strSQL.AppendLine("FROM   Pessoa")
        strSQL.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")

        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Returns just the key column, so a row exists exactly when Pessoa holds the key. A 0 argument
    ''' adds no filter and returns every Pessoa key.
    ''' </summary>
    Friend Shared Function _existePessoaSQLSelect(ByRef CdPessoa As Integer) As String
        Dim strSQL As New Text.StringBuilder
        Dim blnWhere As Boolean

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       Pessoa.Cd_Pessoa")
        strSQL.AppendLine("FROM   Pessoa")

        If Not CdPessoa = Nothing Then
            If blnWhere = False Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Pessoa.Cd_Pessoa=@CdPessoa")
        End If

        Return strSQL.ToString
    End Function
#End Region

End Class
