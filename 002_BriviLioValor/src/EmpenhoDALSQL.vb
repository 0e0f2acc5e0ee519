' Builds SQL command text for the Empenho table, which holds records joined to Pessoa through
' Cd_Cliente to get the customer name, and returns it as strings for callers to run. Callers must
' bind every parameter named in the text. The select builders share one pattern: a fixed column
' list, then optional filters, where a local Where flag puts WHERE before the first filter and And
' before each later one. Insert, update and delete locate a row by Cd_Cliente, Cd_PessoaUsuaria
' and Id_Empenho. Two pairs of statements store integrity values and later compare them: a
' per-record BINARY_CHECKSUM kept in No_CheckSumPAF, and a row count for the whole table kept in
' CheckSumTabela.
Imports System.Data.SqlClient
Imports System.Text

Friend Class EmpenhoDALSQL

#Region " _consultarSQLSelect "
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder
        Return sql.ToString
    End Function
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCliente As Int32 = 0,
                                   Optional ByVal CdPessoaUsuaria As Int32 = 0,
                                   Optional ByVal DtEmissaoInicial As Date = Nothing,
                                   Optional ByVal DtEmissaoFinal As Date = Nothing,
                                   Optional ByVal IdEmpenho As String = "",
                                   Optional ByVal NoSituacao As Integer = 0) As String
        'Geração automatica de comando Select
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       Empenho.Cd_Cliente,")
        sql.AppendLine("       Empenho.Cd_PessoaUsuaria,")
        sql.AppendLine("       Empenho.Ds_IdentificadorEmpenhoNaVenda,")
        sql.AppendLine("       Empenho.Ds_Observacao,")
        sql.AppendLine("       Empenho.Dt_Emissao,")
        sql.AppendLine("       Empenho.Ic_Sincronizado,")
        sql.AppendLine("       Empenho.Id_Empenho,")
        ' Only situations 1 and 2 get a label, so any other No_Situacao value gives a NULL
        ' Ds_Situacao while the raw number is still returned.
        sql.AppendLine("       CASE Empenho.No_Situacao WHEN 1 THEN 'CONCLUIDO'")
        sql.AppendLine("                                WHEN 2 THEN 'PENDENTE'")
        sql.AppendLine("       END AS Ds_Situacao,")

        sql.AppendLine("       Empenho.No_Situacao,")
        sql.AppendLine("       Empenho.Vl_Total,")
        sql.AppendLine("       Pessoa.Nm_Pessoa,")
        ' BINARY_CHECKSUM(*) is computed over every column of the joined row, so a change to the
        ' matching Pessoa row also changes No_CheckSum.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Empenho")
        sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Empenho.Cd_Cliente")
        Dim Where = False


        If CdCliente <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Empenho.Cd_Cliente=@CdCliente")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Empenho.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' Both dates must be set, meaning different from Date's default, for a range to be added.
        ' If only one is given, no date filter is applied. Between includes both ends.
        If DtEmissaoInicial <> Nothing And DtEmissaoFinal <> Nothing Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Empenho.Dt_Emissao Between @DtEmissaoInicial AND @DtEmissaoFinal")
        End If

        ' IdEmpenho must not be Nothing, since Trim is called on it. A blank value or the text "0"
        ' adds no filter.
        If IdEmpenho.Trim <> "" And IdEmpenho <> "0" Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(Empenho.Id_Empenho) =@IdEmpenho")
        End If

        ' For an Integer, Nothing equals 0, so NoSituacao=0 means no situation filter.
        If NoSituacao <> Nothing Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Empenho.No_Situacao=@NoSituacao")
        End If
        Return sql.ToString
    End Function
#End Region
#Region " _obterSQLSelect "
    ''' <summary>
    ''' Returns the same columns and join as _consultarSQLSelect but filters only on the key fields,
    ''' with the same zero, blank and "0" rules. The ByRef arguments are only read, so the caller's
    ''' variables are left unchanged.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdCliente As Int32, ByRef CdPessoaUsuaria As Int32, ByRef IdEmpenho As String) As String
        'Geração automatica de comando Select
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       Empenho.Cd_Cliente,")
        sql.AppendLine("       Empenho.Cd_PessoaUsuaria,")
        sql.AppendLine("       Empenho.Ds_IdentificadorEmpenhoNaVenda,")
        sql.AppendLine("       Empenho.Ds_Observacao,")
        sql.AppendLine("       Empenho.Dt_Emissao,")
        sql.AppendLine("       Empenho.Ic_Sincronizado,")
        sql.AppendLine("       Empenho.Id_Empenho,")
        sql.AppendLine("       CASE Empenho.No_Situacao WHEN 1 THEN 'CONCLUIDO'")
        sql.AppendLine("                                WHEN 2 THEN 'PENDENTE'")
        sql.AppendLine("       END AS Ds_Situacao,")

        sql.AppendLine("       Empenho.No_Situacao,")
        sql.AppendLine("       Empenho.Vl_Total,")
        sql.AppendLine("       Pessoa.Nm_Pessoa,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Empenho")
        sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Empenho.Cd_Cliente")
        Dim Where = False


        If CdCliente <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Empenho.Cd_Cliente=@CdCliente")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Empenho.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If IdEmpenho.Trim <> "" And IdEmpenho <> "0" Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(Empenho.Id_Empenho) =@IdEmpenho")
        End If

        Return sql.ToString
    End Function
#End Region


#Region " _existeSQLSelect "
    ''' <summary>
    ''' Reads Empenho without the Pessoa join, so a row is found even when no matching Pessoa
    ''' exists. No situation label or checksum is returned. Unlike the two builders above, an
    ''' IdEmpenho of "0" does add a filter here; only blank text is skipped.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCliente As Int32, ByRef CdPessoaUsuaria As Int32, ByRef IdEmpenho As String) As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       Empenho.Cd_PessoaUsuaria,")
        sql.AppendLine("       Empenho.Cd_Cliente,")
        sql.AppendLine("       Empenho.Ds_IdentificadorEmpenhoNaVenda,")
        sql.AppendLine("       Empenho.Ds_Observacao,")
        sql.AppendLine("       Empenho.Dt_Emissao,")
        sql.AppendLine("       Empenho.Ic_Sincronizado,")
        sql.AppendLine("       Empenho.Id_Empenho,")

        sql.AppendLine("       Empenho.No_Situacao,")
        sql.AppendLine("       Empenho.Vl_Total")
        sql.AppendLine("FROM   Empenho")


        Dim Where = False


        If CdCliente <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Empenho.Cd_Cliente=@CdCliente")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Empenho.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If IdEmpenho.Trim <> "" Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(Empenho.Id_Empenho) =@IdEmpenho")
        End If

        Return sql.ToString
    End Function
#End Region
#Region " _obterNoCheckSumSQLSelect "
    ''' <summary>
    ''' Returns only the No_CheckSum column, built the same way as in the full selects, so it can be
    ''' compared with a value read earlier without fetching the whole row. The IdEmpenho rule
    ''' matches _existeSQLSelect: "0" is still used as a filter.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCliente As Int32, ByRef CdPessoaUsuaria As Int32, ByRef IdEmpenho As String) As String
        'Geração automatica de comando Select
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Empenho")
        sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Empenho.Cd_Cliente")
        Dim Where = False

        If CdCliente <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Empenho.Cd_Cliente=@CdCliente")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Empenho.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If IdEmpenho.Trim <> "" Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(Empenho.Id_Empenho) =@IdEmpenho")
        End If

        Return sql.ToString
    End Function
#End Region

#Region " _consultarSQLInsert "
    Friend Shared Function _consultarSQLInsert() As String
        'Geração automatica de comando Insert
        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO Empenho")
        sql.AppendLine("           (Cd_Cliente")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Ds_IdentificadorEmpenhoNaVenda")
        sql.AppendLine("           ,Ds_Observacao")
        sql.AppendLine("           ,Dt_Emissao")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Id_Empenho")
        sql.AppendLine("           ,No_Situacao")
        sql.AppendLine("           ,Vl_Total)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_Cliente")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Ds_IdentificadorEmpenhoNaVenda")
        sql.AppendLine("           ,@Ds_Observacao")
        sql.AppendLine("           ,@Dt_Emissao")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Id_Empenho")
        sql.AppendLine("           ,@No_Situacao")
        sql.AppendLine("           ,@Vl_Total)")
        Return sql.ToString
    End Function
#End Region

#Region " _consultarSQLUpdate "
    ''' <summary>
    ''' The three key columns appear only in the WHERE clause, so this statement cannot change them.
    ''' A row with a different key is simply not updated.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        'Geração automatica de comando Update
        Dim sql As New StringBuilder


        sql.AppendLine("Update Empenho")
        sql.AppendLine("SET    Ds_IdentificadorEmpenhoNaVenda = @Ds_IdentificadorEmpenhoNaVenda")
        sql.AppendLine("      ,Ds_Observacao = @Ds_Observacao")
        sql.AppendLine("      ,Dt_Emissao = @Dt_Emissao")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,No_Situacao = @No_Situacao")
        sql.AppendLine("      ,Vl_Total = @Vl_Total")
        sql.AppendLine("WHERE  Cd_Cliente = @Cd_Cliente")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Id_Empenho = @Id_Empenho")

        Return sql.ToString
    End Function
#End Region

#Region " _consultarSQLDelete "
    ''' <summary>
    ''' Removes at most the rows matching all three key values. The count in CheckSumTabela is not
    ''' updated here and must be refreshed separately.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        'Geração automatica de comando Delete
        Dim sql As New StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   Empenho")
        sql.AppendLine("WHERE  Cd_Cliente = @Cd_Cliente")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Id_Empenho = @Id_Empenho")
        Return sql.ToString
    End Function
#End Region


#Region " _selectUpDateCheckSumDeRegistroPAFSQL "
    ''' <summary>
    ''' Stores a checksum of a fixed literal plus six data columns in No_CheckSumPAF for one row.
    ''' The key columns are not part of the hash. Any later change to those six columns without
    ''' running this again makes the row's validation result non-zero.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        'Geração automatica de comando Update
        Dim sql As New StringBuilder

        sql.AppendLine("Update Empenho")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_IdentificadorEmpenhoNaVenda")
        sql.AppendLine("      ,Ds_Observacao")
        sql.AppendLine("      ,Dt_Emissao")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,No_Situacao")
        sql.AppendLine("      ,Vl_Total)")
        sql.AppendLine("WHERE  Cd_Cliente = @Cd_Cliente")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Id_Empenho = @Id_Empenho")
        Return sql.ToString
    End Function
#End Region
#Region " _selectUpDateCheckSumDeTabelaPAFSQL "
    ''' <summary>
    ''' Despite the name, this stores the current row count of Empenho rather than a hash. Count(*)
    ''' already returns 0 for an empty table. If CheckSumTabela has no 'Empenho' row, the update
    ''' affects nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String


        Dim sql As New StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Empenho)")
        sql.AppendLine("WHERE  Nm_Tabela = 'Empenho'")
        Return sql.ToString
    End Function
#End Region


#Region " _selectValidarCheckSumDeTabelaPAFSQL "
    ''' <summary>
    ''' Returns the current row count minus the stored count. Example: if 10 is stored and 12 rows
    ''' now exist, Qt_DiferencaCheckSum is 2; one row removed without refreshing gives -1. If no
    ''' 'Empenho' row exists in CheckSumTabela, the subquery is NULL and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String


        Dim sql As New StringBuilder

        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'Empenho') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   Empenho")


        Return sql.ToString
    End Function
#End Region

#Region " _selectValidarCheckSumDeRegistroPAFSQL "
    ''' <summary>
    ''' Subtracts a fresh checksum of the same literal and columns used by
    ''' _selectUpDateCheckSumDeRegistroPAFSQL from the stored value. The result is 0 when those
    ''' columns are unchanged since the last store, and NULL when No_CheckSumPAF was never set.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        'Geração automatica de comando Select para recuperar dados de integridade na massa de dados, para trabalhar junto ao PAF
        Dim sql As New StringBuilder


        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ds_IdentificadorEmpenhoNaVenda")
        sql.AppendLine("      ,Ds_Observacao")
        sql.AppendLine("      ,Dt_Emissao")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,No_Situacao")
        sql.AppendLine("      ,Vl_Total)")
        sql.AppendLine("FROM   Empenho")
        sql.AppendLine("WHERE  Cd_Cliente = @Cd_Cliente")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Id_Empenho = @Id_Empenho")

        Return sql.ToString
    End Function
#End Region

End Class
