' Builds SQL Server command text for the ApuracaoPIS table, whose rows are keyed by
' Cd_PessoaUsuaria, No_Ano and No_Mes; nothing here opens a connection or runs a command. Each
' Shared function fills a StringBuilder and returns the finished string, and the caller binds the
' named @ parameters and runs it. The select builders share one pattern: a zero argument drops its
' filter, and a local flag decides whether the next condition begins with WHERE or And. The PAF
' functions come in pairs, one that stores a checksum and one that recomputes it, so the two texts
' in each pair must stay aligned.
Imports System.Data.SqlClient
Imports System.Text
Friend Class ApuracaoPISDALSQL
    ''' <summary>
    ''' Retorna comando Sql de Select para obter o proximo identificador para Insert
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim saida As New StringBuilder
        Return saida.ToString
    End Function
    ''' <summary>
    ''' Retorna comando Sql de Select
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = 0 _
                                              , Optional ByVal NoAno As Int32 = 0 _
                                              , Optional ByVal NoMes As Int32 = 0 _
                                               ) As String

        ' The column list ends with a trailing comma so that the checksum expression can follow
        ' it. Any column added here must also be added to the insert and update texts below.
        Dim saida As New StringBuilder
        saida.AppendLine("SELECT ")
        saida.AppendLine("       ApuracaoPIS.Cd_PessoaUsuaria,")
        saida.AppendLine("       ApuracaoPIS.Ic_Sincronizado,")
        saida.AppendLine("       ApuracaoPIS.No_Ano,")
        saida.AppendLine("       ApuracaoPIS.No_Mes,")
        saida.AppendLine("       ApuracaoPIS.Vl_ARecolher,")
        saida.AppendLine("       ApuracaoPIS.Vl_BCCreditoOperacoesPropriasComercializacao,")
        saida.AppendLine("       ApuracaoPIS.Vl_BCCreditoOperacoesPropriasDespesa,")
        saida.AppendLine("       ApuracaoPIS.Vl_BcDebitoOperacoesProprias,")
        saida.AppendLine("       ApuracaoPIS.Vl_CreditoOperacoesPropriasComercializacao,")
        saida.AppendLine("       ApuracaoPIS.Vl_CreditoOperacoesPropriasDespesa,")
        saida.AppendLine("       ApuracaoPIS.Vl_CreditoPeriodoAnterior,")
        saida.AppendLine("       ApuracaoPIS.Vl_CreditoPeriodoFuturo,")
        saida.AppendLine("       ApuracaoPIS.Vl_CreditoUtilizadoDePeriodoAnterior,")
        saida.AppendLine("       ApuracaoPIS.Vl_CreditoUtilizadoDessePeriodo,")
        saida.AppendLine("       ApuracaoPIS.Vl_DebitoOperacoesProprias,")
        saida.AppendLine("       ApuracaoPIS.Vl_OperacoesMonofasicas,")
        saida.AppendLine("       ApuracaoPIS.Vl_OperacoesSemIncidencia,")

        ' BINARY_CHECKSUM(*) hashes every column of the table row, including columns not listed
        ' above. A change to any of them changes No_CheckSum, while identical rows give equal
        ' values.
        saida.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        saida.AppendLine("FROM   ApuracaoPIS")
        ' comWhere starts False, so the first active filter writes WHERE and each later one writes
        ' And. For example, CdPessoaUsuaria=5, NoAno=0 and NoMes=3 give "WHERE /
        ' Cd_PessoaUsuaria=@CdPessoaUsuaria / And / No_Mes=@NoMes". The line breaks that
        ' AppendLine adds are harmless in SQL.
        Dim comWhere As Boolean
        ' For an Int32, Nothing is 0, so this test is true only for non-zero values. A key, year
        ' or month of 0 cannot be filtered on and is treated as "no filter".
        If Not CdPessoaUsuaria = Nothing Then
           If Not comWhere Then
              saida.AppendLine("WHERE    ")
              comWhere = True
           Else
              saida.AppendLine("         And ")
           End If
            ' The select parameters have no underscore (@CdPessoaUsuaria, @NoAno, @NoMes), unlike
            ' the @Cd_PessoaUsuaria style used by the insert, update and delete texts. The caller
            ' must bind the names that match the text it runs.
            saida.AppendLine("ApuracaoPIS.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If Not NoAno = Nothing Then
           If Not comWhere Then
              saida.AppendLine("WHERE    ")
              comWhere = True
           Else
              saida.AppendLine("         And ")
           End If
            saida.AppendLine("ApuracaoPIS.No_Ano=@NoAno")
        End If
        If Not NoMes = Nothing Then
           If Not comWhere Then
              saida.AppendLine("WHERE    ")
              comWhere = True
           Else
              saida.AppendLine("         And ")
           End If
            saida.AppendLine("ApuracaoPIS.No_Mes=@NoMes")
        End If
        ' If all three arguments are zero, no WHERE clause is written and the query returns every
        ' row of ApuracaoPIS.
        Return saida.ToString
    End Function

    ''' <summary>
    ''' Retorna comando Sql de Select para obter o registro
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32 _
                                          ,ByRef NoAno As Int32 _
                                          ,ByRef NoMes As Int32 _
                                          ) As String

        ' Produces the same text as _consultarSQLSelect. The ByRef arguments are only read, and a
        ' zero still drops its filter, so the query returns one row only when all three values are
        ' non-zero and the key is unique.
        Dim saida As New StringBuilder
        saida.AppendLine("SELECT ")
        saida.AppendLine("       ApuracaoPIS.Cd_PessoaUsuaria,")
        saida.AppendLine("       ApuracaoPIS.Ic_Sincronizado,")
        saida.AppendLine("       ApuracaoPIS.No_Ano,")
        saida.AppendLine("       ApuracaoPIS.No_Mes,")
        saida.AppendLine("       ApuracaoPIS.Vl_ARecolher,")
        saida.AppendLine("       ApuracaoPIS.Vl_BCCreditoOperacoesPropriasComercializacao,")
        saida.AppendLine("       ApuracaoPIS.Vl_BCCreditoOperacoesPropriasDespesa,")
        saida.AppendLine("       ApuracaoPIS.Vl_BcDebitoOperacoesProprias,")
        saida.AppendLine("       ApuracaoPIS.Vl_CreditoOperacoesPropriasComercializacao,")
        saida.AppendLine("       ApuracaoPIS.Vl_CreditoOperacoesPropriasDespesa,")
        saida.AppendLine("       ApuracaoPIS.Vl_CreditoPeriodoAnterior,")
        saida.AppendLine("       ApuracaoPIS.Vl_CreditoPeriodoFuturo,")
        saida.AppendLine("       ApuracaoPIS.Vl_CreditoUtilizadoDePeriodoAnterior,")
        saida.AppendLine("       ApuracaoPIS.Vl_CreditoUtilizadoDessePeriodo,")
        saida.AppendLine("       ApuracaoPIS.Vl_DebitoOperacoesProprias,")
        saida.AppendLine("       ApuracaoPIS.Vl_OperacoesMonofasicas,")
        saida.AppendLine("       ApuracaoPIS.Vl_OperacoesSemIncidencia,")


        saida.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        saida.AppendLine("FROM   ApuracaoPIS")
        Dim comWhere As Boolean
        If Not CdPessoaUsuaria = Nothing Then
           If Not comWhere Then
              saida.AppendLine("WHERE    ")
              comWhere = True
           Else
              saida.AppendLine("         And ")
           End If
            saida.AppendLine("ApuracaoPIS.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If Not NoAno = Nothing Then
           If Not comWhere Then
              saida.AppendLine("WHERE    ")
              comWhere = True
           Else
              saida.AppendLine("         And ")
           End If
            saida.AppendLine("ApuracaoPIS.No_Ano=@NoAno")
        End If
        If Not NoMes = Nothing Then
           If Not comWhere Then
              saida.AppendLine("WHERE    ")
              comWhere = True
           Else
              saida.AppendLine("         And ")
           End If
            saida.AppendLine("ApuracaoPIS.No_Mes=@NoMes")
        End If
        Return saida.ToString
    End Function

    ''' <summary>
    ''' Retorna comando Sql de Select para verificar se o objeto existe
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32 _
                                           ,ByRef NoAno As Int32 _
                                           ,ByRef NoMes As Int32 _
                                           ) As String

        ' Lists the same columns as the other selects but has no checksum column, so the last
        ' listed column ends without a comma and is followed directly by FROM.
        Dim saida As New StringBuilder
        saida.AppendLine("SELECT ")
        saida.AppendLine("       ApuracaoPIS.Cd_PessoaUsuaria,")
        saida.AppendLine("       ApuracaoPIS.Ic_Sincronizado,")
        saida.AppendLine("       ApuracaoPIS.No_Ano,")
        saida.AppendLine("       ApuracaoPIS.No_Mes,")
        saida.AppendLine("       ApuracaoPIS.Vl_ARecolher,")
        saida.AppendLine("       ApuracaoPIS.Vl_BCCreditoOperacoesPropriasComercializacao,")
        saida.AppendLine("       ApuracaoPIS.Vl_BCCreditoOperacoesPropriasDespesa,")
        saida.AppendLine("       ApuracaoPIS.Vl_BcDebitoOperacoesProprias,")
        saida.AppendLine("       ApuracaoPIS.Vl_CreditoOperacoesPropriasComercializacao,")
        saida.AppendLine("       ApuracaoPIS.Vl_CreditoOperacoesPropriasDespesa,")
        saida.AppendLine("       ApuracaoPIS.Vl_CreditoPeriodoAnterior,")
        saida.AppendLine("       ApuracaoPIS.Vl_CreditoPeriodoFuturo,")
        saida.AppendLine("       ApuracaoPIS.Vl_CreditoUtilizadoDePeriodoAnterior,")
        saida.AppendLine("       ApuracaoPIS.Vl_CreditoUtilizadoDessePeriodo,")
        saida.AppendLine("       ApuracaoPIS.Vl_DebitoOperacoesProprias,")
        saida.AppendLine("       ApuracaoPIS.Vl_OperacoesMonofasicas,")
        saida.AppendLine("       ApuracaoPIS.Vl_OperacoesSemIncidencia")
        saida.AppendLine("FROM   ApuracaoPIS")
        Dim comWhere As Boolean
        ' The filter logic is the same as in the other selects. With all three arguments zero, the
        ' query matches every row, so it answers "does any row exist" rather than "does this row
        ' exist".
        If Not CdPessoaUsuaria = Nothing Then
           If Not comWhere Then
              saida.AppendLine("WHERE    ")
              comWhere = True
           Else
              saida.AppendLine("         And ")
           End If
            saida.AppendLine("ApuracaoPIS.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If Not NoAno = Nothing Then
           If Not comWhere Then
              saida.AppendLine("WHERE    ")
              comWhere = True
           Else
              saida.AppendLine("         And ")
           End If
            saida.AppendLine("ApuracaoPIS.No_Ano=@NoAno")
        End If
        If Not NoMes = Nothing Then
           If Not comWhere Then
              saida.AppendLine("WHERE    ")
              comWhere = True
           Else
              saida.AppendLine("         And ")
           End If
            saida.AppendLine("ApuracaoPIS.No_Mes=@NoMes")
        End If
        Return saida.ToString
    End Function

    ''' <summary>
    ''' Retorna comando Sql de Select para obter o valor de numero de checksum do registro
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32 _
                                                    ,ByRef NoAno As Int32 _
                                                    ,ByRef NoMes As Int32 _
                                                    ) As String

        ' Selects only BINARY_CHECKSUM(*). For the same row, this gives the same number as the
        ' No_CheckSum column returned by _consultarSQLSelect and _obterSQLSelect.
        Dim saida As New StringBuilder

        saida.AppendLine("SELECT ")


        saida.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        saida.AppendLine("FROM   ApuracaoPIS")
        Dim comWhere As Boolean
        ' The same zero-skips-filter rule applies. If no key is given, the result holds one
        ' checksum per row of the table.
        If Not CdPessoaUsuaria = Nothing Then
           If Not comWhere Then
              saida.AppendLine("WHERE    ")
              comWhere = True
           Else
              saida.AppendLine("         And ")
           End If
            saida.AppendLine("ApuracaoPIS.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If Not NoAno = Nothing Then
           If Not comWhere Then
              saida.AppendLine("WHERE    ")
              comWhere = True
           Else
              saida.AppendLine("         And ")
           End If
            saida.AppendLine("ApuracaoPIS.No_Ano=@NoAno")
        End If
        If Not NoMes = Nothing Then
           If Not comWhere Then
              saida.AppendLine("WHERE    ")
              comWhere = True
           Else
              saida.AppendLine("         And ")
           End If
            saida.AppendLine("ApuracaoPIS.No_Mes=@NoMes")
        End If

        Return saida.ToString
    End Function


    ''' <summary>
    ''' Retorna comando Sql de Insert
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        ' Names all 17 data columns with parameters of the same name prefixed by @. No_CheckSumPAF
        ' is not set here; it is written only by _selectUpDateCheckSumDeRegistroPAFSQL.
        Dim saida As New StringBuilder
        saida.AppendLine("INSERT INTO ApuracaoPIS")
        saida.AppendLine("           (Cd_PessoaUsuaria")
        saida.AppendLine("           ,Ic_Sincronizado")
        saida.AppendLine("           ,No_Ano")
        saida.AppendLine("           ,No_Mes")
        saida.AppendLine("           ,Vl_ARecolher")
        saida.AppendLine("           ,Vl_BCCreditoOperacoesPropriasComercializacao")
        saida.AppendLine("           ,Vl_BCCreditoOperacoesPropriasDespesa")
        saida.AppendLine("           ,Vl_BcDebitoOperacoesProprias")
        saida.AppendLine("           ,Vl_CreditoOperacoesPropriasComercializacao")
        saida.AppendLine("           ,Vl_CreditoOperacoesPropriasDespesa")
        saida.AppendLine("           ,Vl_CreditoPeriodoAnterior")
        saida.AppendLine("           ,Vl_CreditoPeriodoFuturo")
        saida.AppendLine("           ,Vl_CreditoUtilizadoDePeriodoAnterior")
        saida.AppendLine("           ,Vl_CreditoUtilizadoDessePeriodo")
        saida.AppendLine("           ,Vl_DebitoOperacoesProprias")
        saida.AppendLine("           ,Vl_OperacoesMonofasicas")
        saida.AppendLine("           ,Vl_OperacoesSemIncidencia)")

        saida.AppendLine("VALUES")
        ' VALUES is matched to the column list by position, so reordering either list without the
        ' other stores values in the wrong columns.
        saida.AppendLine("           (@Cd_PessoaUsuaria")
        saida.AppendLine("           ,@Ic_Sincronizado")
        saida.AppendLine("           ,@No_Ano")
        saida.AppendLine("           ,@No_Mes")
        saida.AppendLine("           ,@Vl_ARecolher")
        saida.AppendLine("           ,@Vl_BCCreditoOperacoesPropriasComercializacao")
        saida.AppendLine("           ,@Vl_BCCreditoOperacoesPropriasDespesa")
        saida.AppendLine("           ,@Vl_BcDebitoOperacoesProprias")
        saida.AppendLine("           ,@Vl_CreditoOperacoesPropriasComercializacao")
        saida.AppendLine("           ,@Vl_CreditoOperacoesPropriasDespesa")
        saida.AppendLine("           ,@Vl_CreditoPeriodoAnterior")
        saida.AppendLine("           ,@Vl_CreditoPeriodoFuturo")
        saida.AppendLine("           ,@Vl_CreditoUtilizadoDePeriodoAnterior")
        saida.AppendLine("           ,@Vl_CreditoUtilizadoDessePeriodo")
        saida.AppendLine("           ,@Vl_DebitoOperacoesProprias")
        saida.AppendLine("           ,@Vl_OperacoesMonofasicas")
        saida.AppendLine("           ,@Vl_OperacoesSemIncidencia)")
        Return saida.ToString
    End Function

    ''' <summary>
    ''' Retorna comando Sql de Update
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        ' The three key columns appear only in WHERE, never in SET, so this statement can change a
        ' row's values but cannot move it to another person or period.
        Dim saida As New StringBuilder
        saida.AppendLine("Update ApuracaoPIS")
        saida.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        saida.AppendLine("      ,Vl_ARecolher = @Vl_ARecolher")
        saida.AppendLine("      ,Vl_BCCreditoOperacoesPropriasComercializacao = @Vl_BCCreditoOperacoesPropriasComercializacao")
        saida.AppendLine("      ,Vl_BCCreditoOperacoesPropriasDespesa = @Vl_BCCreditoOperacoesPropriasDespesa")
        saida.AppendLine("      ,Vl_BcDebitoOperacoesProprias = @Vl_BcDebitoOperacoesProprias")
        saida.AppendLine("      ,Vl_CreditoOperacoesPropriasComercializacao = @Vl_CreditoOperacoesPropriasComercializacao")
        saida.AppendLine("      ,Vl_CreditoOperacoesPropriasDespesa = @Vl_CreditoOperacoesPropriasDespesa")
        saida.AppendLine("      ,Vl_CreditoPeriodoAnterior = @Vl_CreditoPeriodoAnterior")
        saida.AppendLine("      ,Vl_CreditoPeriodoFuturo = @Vl_CreditoPeriodoFuturo")
        saida.AppendLine("      ,Vl_CreditoUtilizadoDePeriodoAnterior = @Vl_CreditoUtilizadoDePeriodoAnterior")
        saida.AppendLine("      ,Vl_CreditoUtilizadoDessePeriodo = @Vl_CreditoUtilizadoDessePeriodo")
        saida.AppendLine("      ,Vl_DebitoOperacoesProprias = @Vl_DebitoOperacoesProprias")
        saida.AppendLine("      ,Vl_OperacoesMonofasicas = @Vl_OperacoesMonofasicas")
        saida.AppendLine("      ,Vl_OperacoesSemIncidencia = @Vl_OperacoesSemIncidencia")

        ' Unlike the selects, all three key parameters are always present and required. A missing
        ' parameter is an SQL error, not a wider match.
        saida.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        saida.AppendLine("       And No_Ano = @No_Ano")
        saida.AppendLine("       And No_Mes = @No_Mes")
        Return saida.ToString
    End Function

    ''' <summary>
    ''' Retorna comando Sql de Delete
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        ' Deletes the rows that match all three key parameters, and only those. No_CheckSumPAF and
        ' CheckSumTabela are not touched by this text.
        Dim saida As New StringBuilder
        saida.AppendLine("DELETE ")
        saida.AppendLine("FROM   ApuracaoPIS")

        saida.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        saida.AppendLine("       And No_Ano = @No_Ano")
        saida.AppendLine("       And No_Mes = @No_Mes")
        Return saida.ToString
    End Function
    ''' <summary>
    ''' Retorna comando SQL de Update para atualizar o checksum do PAF
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        ' Stores a per-row checksum in No_CheckSumPAF for the row with the given key.
        ' _selectValidarCheckSumDeRegistroPAFSQL recomputes it later and compares the two.
        Dim saida As New StringBuilder
        saida.AppendLine("Update ApuracaoPIS")
        saida.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        saida.AppendLine("      ,Vl_ARecolher")
        saida.AppendLine("      ,Vl_BCCreditoOperacoesPropriasComercializacao")
        saida.AppendLine("      ,Vl_BCCreditoOperacoesPropriasDespesa")
        saida.AppendLine("      ,Vl_BcDebitoOperacoesProprias")
        saida.AppendLine("      ,Vl_CreditoOperacoesPropriasComercializacao")
        saida.AppendLine("      ,Vl_CreditoOperacoesPropriasDespesa")
        saida.AppendLine("      ,Vl_CreditoPeriodoAnterior")
        saida.AppendLine("      ,Vl_CreditoPeriodoFuturo")
        saida.AppendLine("      ,Vl_DebitoOperacoesProprias")
        saida.AppendLine("      ,Vl_OperacoesMonofasicas")
        saida.AppendLine("      ,Vl_OperacoesSemIncidencia)")

        saida.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        saida.AppendLine("       And No_Ano = @No_Ano")
        saida.AppendLine("       And No_Mes = @No_Mes")
        Return saida.ToString
    End Function
    ''' <summary>
    ''' Retorna comando SQL de Update para atualizar o checksum da tabela no cabeçalho
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        ' Records a table-level value in CheckSumTabela, in the row whose Nm_Tabela is
        ' 'ApuracaoPIS'. If that row does not exist, the update affects nothing.
        Dim saida As New StringBuilder
        saida.AppendLine("UPDATE CheckSumTabela")
        ' The value stored is the current row count of ApuracaoPIS, not a hash. Inserts and
        ' deletes change it, while updates to existing rows do not.
        saida.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ApuracaoPIS)")
        saida.AppendLine("WHERE  Nm_Tabela = 'ApuracaoPIS'")
        Return saida.ToString
    End Function
    ''' <summary>
    ''' Retorna comando Sql de Select para validar CheckSum da Tabela
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim saida As New StringBuilder
        ' Returns the current row count minus the stored value. For example, a stored 10 with 12
        ' rows now gives 2, and 0 means the count is unchanged since the last table update. If
        ' CheckSumTabela has no 'ApuracaoPIS' row, the subquery is NULL and so is the result.
        saida.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        saida.AppendLine("                             FROM   CheckSumTabela")
        saida.AppendLine("                            WHERE  Nm_Tabela = 'ApuracaoPIS') As Qt_DiferencaCheckSum")
        saida.AppendLine("FROM   ApuracaoPIS")
        Return saida.ToString
    End Function
    ''' <summary>
    ''' Retorna comando Sql de Select para validar CheckSum dos registros
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim saida As New StringBuilder
        ' Gives, for the keyed row, the stored No_ChecksumPAF minus a fresh checksum of the same
        ' columns, so 0 means they match. The result is NULL if No_ChecksumPAF was never set, and
        ' no row is returned if the key does not exist.
        saida.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        saida.AppendLine("      ,Vl_ARecolher")
        saida.AppendLine("      ,Vl_BCCreditoOperacoesPropriasComercializacao")
        saida.AppendLine("      ,Vl_BCCreditoOperacoesPropriasDespesa")
        saida.AppendLine("      ,Vl_BcDebitoOperacoesProprias")
        saida.AppendLine("      ,Vl_CreditoOperacoesPropriasComercializacao")
        saida.AppendLine("      ,Vl_CreditoOperacoesPropriasDespesa")
        saida.AppendLine("      ,Vl_CreditoPeriodoAnterior")
        saida.AppendLine("      ,Vl_CreditoPeriodoFuturo")
        saida.AppendLine("      ,Vl_DebitoOperacoesProprias")
        saida.AppendLine("      ,Vl_OperacoesMonofasicas")
        saida.AppendLine("      ,Vl_OperacoesSemIncidencia)")
        saida.AppendLine("FROM   ApuracaoPIS")

        saida.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        saida.AppendLine("       And No_Ano = @No_Ano")
        saida.AppendLine("       And No_Mes = @No_Mes")
        Return saida.ToString
    End Function
End Class
