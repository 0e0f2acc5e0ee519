''' <summary>
''' Builds, as plain strings, the SQL Server statements used to read, insert, update and delete rows
''' of DescontinuidadeEncerranteBico, plus statements that hand out new keys and that write and
''' check stored checksums. Nothing is executed here: each method returns text with @-named
''' placeholders, which the caller must bind and run. The select builders share one pattern in which
''' a zero argument drops its filter, so supplying neither argument yields every row. The record
''' checksum is written by one statement and recomputed by another from the same literal and column
''' list, and the table checksum is just the row count, so each writer and its checker must change
''' together.
''' </summary>
Class DescontinuidadeEncerranteBicoDALSQL

    ''' <summary>
    ''' Returns a batch that reads the next key for Cd_DescontinuidadeEncerranteBico from
    ''' SequenciadorGeral and advances the counter inside one transaction. The caller gets the value
    ''' from the batch's single SELECT, since the UPDATE returns no rows.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("BEGIN TRANSACTION")
        ' The key is built by joining the two numbers as text and converting the result back to
        ' integer, so No_BD acts as a trailing suffix. For example, No_Sequencial 15 and No_BD 3
        ' give the text "153" and the key 153. A long combined text can exceed the integer range
        ' and make the conversion fail.
        SQL.AppendLine("Select  Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' UPDLOCK with HOLDLOCK keeps the counter row locked until COMMIT, so a second caller
        ' running the same batch waits instead of reading the same sequence number.
        SQL.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro")
        SQL.AppendLine("WHERE   Nm_Atributo = 'Cd_DescontinuidadeEncerranteBico'")
        ' The increment runs after the read, so the returned key uses the value from before the
        ' increment, and the next call sees the increased one.
        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_DescontinuidadeEncerranteBico'")
        SQL.AppendLine("COMMIT TRANSACTION")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Builds the main filtered read. Both parameters are Integer, so Nothing means 0 and a real
    ''' value of 0 cannot be searched for. With no arguments, or both 0, the query has no WHERE
    ''' clause and returns the whole table.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdDescontinuidadeEncerranteBico As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing) As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Cd_Bico,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Cd_CnpjEmpresaFezManutencaoBomba,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Cd_CpfTecnicoFezManutencaoBomba,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Cd_DescontinuidadeEncerranteBico,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Cd_PessoaUsuaria,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Ds_Justificativa,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Ds_LacreBombaAplicado,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Ds_LacreBombaRemovido,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Ds_MedidaAdotadaParaCorrecao,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Ds_Motivo,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Dt_DescontinuidadeEncerranteBico,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Ic_HouveSubstituicaoDaCPU,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Ic_Sincronizado,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Nm_EmpresaFezManutencaoBomba,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.No_ChecksumPAF,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.No_EncerranteAntesDescontinuidade,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.No_EncerranteAposDescontinuidade,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.No_SequenciaDeEncerranteAnterior,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.No_SequenciaDeEncerrantePosterior,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Qt_VariacaoEncerrante,")
        ' BINARY_CHECKSUM(*) hashes every column of the row into No_CheckSum. Its value changes
        ' when any column changes, apart from rare collisions. It is not the stored
        ' No_ChecksumPAF.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' NOLOCK reads without shared locks, so the result can include uncommitted changes made by
        ' other transactions.
        SQL.AppendLine("FROM   DescontinuidadeEncerranteBico With (NoLock)")
        ' Where records whether a WHERE has already been written. The first filter added gets
        ' "WHERE" and any later one gets "And". With both arguments set, the text ends as WHERE
        ' ...Cd_DescontinuidadeEncerranteBico=@CdDescontinuidadeEncerranteBico And
        ' ...Cd_PessoaUsuaria=@CdPessoaUsuaria.
        Dim Where As Boolean
        If CdDescontinuidadeEncerranteBico <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' The filter placeholders have no underscore (@CdDescontinuidadeEncerranteBico),
            ' unlike the @Cd_... names in the insert, update, delete and checksum statements, so
            ' the caller must bind the name that matches each statement.
            SQL.AppendLine("DescontinuidadeEncerranteBico.Cd_DescontinuidadeEncerranteBico=@CdDescontinuidadeEncerranteBico")
        End If
        ' The user filter is independent of the key filter. Passing only CdPessoaUsuaria returns
        ' every row of that user.
        If CdPessoaUsuaria <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("DescontinuidadeEncerranteBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Produces exactly the same text as _consultarSQLSelect, including the zero-means-no-filter
    ''' rule. The only difference is that both arguments must be passed. They are declared ByRef,
    ''' but this method only reads them.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdDescontinuidadeEncerranteBico As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Cd_Bico,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Cd_CnpjEmpresaFezManutencaoBomba,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Cd_CpfTecnicoFezManutencaoBomba,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Cd_DescontinuidadeEncerranteBico,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Cd_PessoaUsuaria,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Ds_Justificativa,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Ds_LacreBombaAplicado,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Ds_LacreBombaRemovido,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Ds_MedidaAdotadaParaCorrecao,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Ds_Motivo,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Dt_DescontinuidadeEncerranteBico,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Ic_HouveSubstituicaoDaCPU,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Ic_Sincronizado,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Nm_EmpresaFezManutencaoBomba,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.No_ChecksumPAF,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.No_EncerranteAntesDescontinuidade,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.No_EncerranteAposDescontinuidade,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.No_SequenciaDeEncerranteAnterior,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.No_SequenciaDeEncerrantePosterior,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Qt_VariacaoEncerrante,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   DescontinuidadeEncerranteBico With (NoLock)")
        Dim Where As Boolean
        If CdDescontinuidadeEncerranteBico <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("DescontinuidadeEncerranteBico.Cd_DescontinuidadeEncerranteBico=@CdDescontinuidadeEncerranteBico")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("DescontinuidadeEncerranteBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Same filters and columns as the other selects but without the No_CheckSum column, and with
    ''' Cd_PessoaUsuaria moved to the first position. A reader that fetches columns by position must
    ''' follow this order, not the order of _consultarSQLSelect.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdDescontinuidadeEncerranteBico As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Cd_PessoaUsuaria,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Cd_Bico,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Cd_CnpjEmpresaFezManutencaoBomba,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Cd_CpfTecnicoFezManutencaoBomba,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Cd_DescontinuidadeEncerranteBico,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Ds_Justificativa,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Ds_LacreBombaAplicado,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Ds_LacreBombaRemovido,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Ds_MedidaAdotadaParaCorrecao,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Ds_Motivo,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Dt_DescontinuidadeEncerranteBico,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Ic_HouveSubstituicaoDaCPU,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Ic_Sincronizado,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Nm_EmpresaFezManutencaoBomba,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.No_ChecksumPAF,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.No_EncerranteAntesDescontinuidade,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.No_EncerranteAposDescontinuidade,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.No_SequenciaDeEncerranteAnterior,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.No_SequenciaDeEncerrantePosterior,")
        SQL.AppendLine("       DescontinuidadeEncerranteBico.Qt_VariacaoEncerrante")
        SQL.AppendLine("FROM   DescontinuidadeEncerranteBico With (NoLock)")
        Dim Where As Boolean
        If CdDescontinuidadeEncerranteBico <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("DescontinuidadeEncerranteBico.Cd_DescontinuidadeEncerranteBico=@CdDescontinuidadeEncerranteBico")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("DescontinuidadeEncerranteBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the whole-row BINARY_CHECKSUM for the matching rows, so the current checksum
    ''' can be read without fetching the data. The filtering rules are the same as in the other
    ''' selects, so zero arguments return one checksum per row of the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdDescontinuidadeEncerranteBico As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   DescontinuidadeEncerranteBico With (NoLock)")
        Dim Where As Boolean
        If CdDescontinuidadeEncerranteBico <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("DescontinuidadeEncerranteBico.Cd_DescontinuidadeEncerranteBico=@CdDescontinuidadeEncerranteBico")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("DescontinuidadeEncerranteBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return SQL.ToString
    End Function


    ''' <summary>
    ''' Insert of all twenty columns, each taken from a same-named @ parameter. The key
    ''' Cd_DescontinuidadeEncerranteBico is not generated by this statement and must be bound by the
    ''' caller; the identifier batch above is the key source shown here. No_ChecksumPAF is also
    ''' inserted as bound, and is only derived from the row when the record checksum update runs.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("INSERT INTO DescontinuidadeEncerranteBico")
        SQL.AppendLine("           (Cd_Bico")
        SQL.AppendLine("           ,Cd_CnpjEmpresaFezManutencaoBomba")
        SQL.AppendLine("           ,Cd_CpfTecnicoFezManutencaoBomba")
        SQL.AppendLine("           ,Cd_DescontinuidadeEncerranteBico")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Ds_Justificativa")
        SQL.AppendLine("           ,Ds_LacreBombaAplicado")
        SQL.AppendLine("           ,Ds_LacreBombaRemovido")
        SQL.AppendLine("           ,Ds_MedidaAdotadaParaCorrecao")
        SQL.AppendLine("           ,Ds_Motivo")
        SQL.AppendLine("           ,Dt_DescontinuidadeEncerranteBico")
        SQL.AppendLine("           ,Ic_HouveSubstituicaoDaCPU")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Nm_EmpresaFezManutencaoBomba")
        SQL.AppendLine("           ,No_ChecksumPAF")
        SQL.AppendLine("           ,No_EncerranteAntesDescontinuidade")
        SQL.AppendLine("           ,No_EncerranteAposDescontinuidade")
        SQL.AppendLine("           ,No_SequenciaDeEncerranteAnterior")
        SQL.AppendLine("           ,No_SequenciaDeEncerrantePosterior")
        SQL.AppendLine("           ,Qt_VariacaoEncerrante)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Bico")
        SQL.AppendLine("           ,@Cd_CnpjEmpresaFezManutencaoBomba")
        SQL.AppendLine("           ,@Cd_CpfTecnicoFezManutencaoBomba")
        SQL.AppendLine("           ,@Cd_DescontinuidadeEncerranteBico")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Ds_Justificativa")
        SQL.AppendLine("           ,@Ds_LacreBombaAplicado")
        SQL.AppendLine("           ,@Ds_LacreBombaRemovido")
        SQL.AppendLine("           ,@Ds_MedidaAdotadaParaCorrecao")
        SQL.AppendLine("           ,@Ds_Motivo")
        SQL.AppendLine("           ,@Dt_DescontinuidadeEncerranteBico")
        SQL.AppendLine("           ,@Ic_HouveSubstituicaoDaCPU")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Nm_EmpresaFezManutencaoBomba")
        SQL.AppendLine("           ,@No_ChecksumPAF")
        SQL.AppendLine("           ,@No_EncerranteAntesDescontinuidade")
        SQL.AppendLine("           ,@No_EncerranteAposDescontinuidade")
        SQL.AppendLine("           ,@No_SequenciaDeEncerranteAnterior")
        SQL.AppendLine("           ,@No_SequenciaDeEncerrantePosterior")
        SQL.AppendLine("           ,@Qt_VariacaoEncerrante)")
        Return SQL.ToString
    End Function


    ''' <summary>
    ''' Overwrites every non-key column of one row with the bound parameters. The two key columns
    ''' appear only in the WHERE clause and are never changed.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("Update DescontinuidadeEncerranteBico")
        SQL.AppendLine("SET    Cd_Bico = @Cd_Bico")
        SQL.AppendLine("      ,Cd_CnpjEmpresaFezManutencaoBomba = @Cd_CnpjEmpresaFezManutencaoBomba")
        SQL.AppendLine("      ,Cd_CpfTecnicoFezManutencaoBomba = @Cd_CpfTecnicoFezManutencaoBomba")
        SQL.AppendLine("      ,Ds_Justificativa = @Ds_Justificativa")
        SQL.AppendLine("      ,Ds_LacreBombaAplicado = @Ds_LacreBombaAplicado")
        SQL.AppendLine("      ,Ds_LacreBombaRemovido = @Ds_LacreBombaRemovido")
        SQL.AppendLine("      ,Ds_MedidaAdotadaParaCorrecao = @Ds_MedidaAdotadaParaCorrecao")
        SQL.AppendLine("      ,Ds_Motivo = @Ds_Motivo")
        SQL.AppendLine("      ,Dt_DescontinuidadeEncerranteBico = @Dt_DescontinuidadeEncerranteBico")
        SQL.AppendLine("      ,Ic_HouveSubstituicaoDaCPU = @Ic_HouveSubstituicaoDaCPU")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_EmpresaFezManutencaoBomba = @Nm_EmpresaFezManutencaoBomba")
        ' No_ChecksumPAF is set from its parameter like any other column. Unless the bound value
        ' matches the new data, the record validation reports a nonzero difference until the
        ' record checksum update is run again.
        SQL.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        SQL.AppendLine("      ,No_EncerranteAntesDescontinuidade = @No_EncerranteAntesDescontinuidade")
        SQL.AppendLine("      ,No_EncerranteAposDescontinuidade = @No_EncerranteAposDescontinuidade")
        SQL.AppendLine("      ,No_SequenciaDeEncerranteAnterior = @No_SequenciaDeEncerranteAnterior")
        SQL.AppendLine("      ,No_SequenciaDeEncerrantePosterior = @No_SequenciaDeEncerrantePosterior")
        SQL.AppendLine("      ,Qt_VariacaoEncerrante = @Qt_VariacaoEncerrante")
        ' The row is matched on the key and user together, so an existing key with a different
        ' user updates zero rows without any error.
        SQL.AppendLine("WHERE  Cd_DescontinuidadeEncerranteBico = @Cd_DescontinuidadeEncerranteBico")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Deletes the row matching both key and user. Zero rows are deleted when the pair does not
    ''' match. The stored table checksum is not changed here.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   DescontinuidadeEncerranteBico")
        SQL.AppendLine("WHERE  Cd_DescontinuidadeEncerranteBico = @Cd_DescontinuidadeEncerranteBico")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Recomputes No_ChecksumPAF from the row's own data for one key and user pair. It must follow
    ''' any insert or update that changes the hashed columns, or the record validation will report a
    ''' difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("Update DescontinuidadeEncerranteBico")
        ' Only the fixed leading literal and nine columns feed the checksum. Changes to
        ' Ds_Justificativa, Ds_MedidaAdotadaParaCorrecao, the Ic_ flags,
        ' Nm_EmpresaFezManutencaoBomba, the No_Sequencia columns or Qt_VariacaoEncerrante leave it
        ' unchanged. The literal and the column list must stay identical to those in
        ' _selectValidarCheckSumDeRegistroPAFSQL.
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Bico, Cd_CnpjEmpresaFezManutencaoBomba, Cd_CpfTecnicoFezManutencaoBomba, Ds_LacreBombaAplicado, Ds_LacreBombaRemovido, Ds_Motivo, Dt_DescontinuidadeEncerranteBico, No_EncerranteAntesDescontinuidade, No_EncerranteAposDescontinuidade)")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_DescontinuidadeEncerranteBico = @Cd_DescontinuidadeEncerranteBico")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Stores the table's current row count in the CheckSumTabela row named
    ''' 'DescontinuidadeEncerranteBico'. If that row does not exist, the update affects nothing and
    ''' no row is created.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("UPDATE CheckSumTabela")
        ' Count of a column counts only its non-null values. For example, a table with 12 rows
        ' whose keys are all filled gives No_CheckSum = 12.
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(Cd_DescontinuidadeEncerranteBico),0) FROM DescontinuidadeEncerranteBico)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'DescontinuidadeEncerranteBico'")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns one row with the live row count minus the stored table checksum, so 0 means they
    ''' agree. Inserts or deletes made after the last table checksum update show up as a nonzero
    ''' value.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder
        ' Example: 12 rows now and 10 stored gives 2, and 9 rows now gives -1. If the
        ' CheckSumTabela row is missing, IsNull turns the stored value into 0 and the result
        ' equals the row count.
        SQL.AppendLine("SELECT ABS(IsNull(Count(Cd_DescontinuidadeEncerranteBico),0)) - ABS(IsNull((SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                                                                            FROM   CheckSumTabela")
        SQL.AppendLine("                                                                            WHERE  CheckSumTabela.Nm_Tabela = 'DescontinuidadeEncerranteBico'),0)) As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM DescontinuidadeEncerranteBico")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns the stored record checksum minus the checksum recomputed from the current data for
    ''' one key and user pair. If the pair does not exist, the result is an empty set rather than a
    ''' 0.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder
        ' Both sides are taken as absolute values before subtracting. For example, stored -5000
        ' and recomputed -5000 give 5000 - 5000 = 0. A null stored checksum counts as 0, so the
        ' result is minus the absolute recomputed checksum.
        SQL.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca',Cd_Bico, Cd_CnpjEmpresaFezManutencaoBomba, Cd_CpfTecnicoFezManutencaoBomba, Ds_LacreBombaAplicado, Ds_LacreBombaRemovido, Ds_Motivo, Dt_DescontinuidadeEncerranteBico, No_EncerranteAntesDescontinuidade, No_EncerranteAposDescontinuidade)) As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   DescontinuidadeEncerranteBico")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_DescontinuidadeEncerranteBico = @Cd_DescontinuidadeEncerranteBico")
        Return SQL.ToString
    End Function

End Class
