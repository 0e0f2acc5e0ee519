' Builds SQL text as plain strings for reading, writing and integrity-checking rows of the
' CTRCEmitido table; no function here opens a connection or runs a command, so the caller binds
' the @ parameters and executes the text. The select builders share one pattern: a fixed column
' list, then a WHERE clause assembled only from the filter arguments that are non-zero or
' non-default, so the parameters bound must match the filters actually emitted. The insert, update
' and delete statements identify a row by the composite key Cd_PessoaUsuaria, Cd_TipoCtrc and
' No_CTRCEmitido. The checksum functions come in pairs: one stores a value (a per-row
' No_CheckSumPAF, or a per-table count in CheckSumTabela) and the other compares live data with
' it, so the storing statement has to run after rows change for the comparison to give zero.
Option Strict On
Imports System.Text

''' <summary>
''' Has no fields; every member is Shared and returns a new string from its own StringBuilder, so
''' calls are independent of one another and may be made in any order.
''' </summary>
Friend Class CTRCEmitidoDALSQL

#Region "SelectSQL"

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New StringBuilder

        Return SQL.ToString

    End Function


    ''' <summary>
    ''' Each optional argument left at its default adds no filter: an Integer 0 and a Date of
    ''' Nothing (Date.MinValue) both compare equal to Nothing, so a genuine code of 0 cannot be used
    ''' as a filter. With no arguments at all, the query returns every row of the table.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(
        Optional ByVal CdPessoaUsuaria As Integer = 0, _
        Optional ByVal CdTipoCtrc As Integer = 0, _
        Optional ByVal NoCTRCEmitido As Integer = 0, _
        Optional ByVal CdCliente As Integer = 0, _
        Optional ByVal CdClienteNF As Integer = 0, _
        Optional ByVal DtEmissaoCTRCEmitidoInicial As Date = Nothing, _
        Optional ByVal DtEmissaoCTRCEmitidoFinal As Date = Nothing, _
        Optional ByVal DtEmissaoNFInicial As Date = Nothing, _
        Optional ByVal DtEmissaoNFFinal As Date = Nothing) As String

        Dim SQL As New StringBuilder
        '=============================================================================='
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       CTRCEmitido.Cd_Cfop,")
        SQL.AppendLine("       CTRCEmitido.Cd_Cliente,")
        SQL.AppendLine("       CTRCEmitido.Cd_ClienteNF,")
        SQL.AppendLine("       CTRCEmitido.Cd_PessoaUsuaria,")
        SQL.AppendLine("       CTRCEmitido.Cd_TipoCtrc,")
        SQL.AppendLine("       CTRCEmitido.Cd_TipoNF,")
        SQL.AppendLine("       CTRCEmitido.Ds_ChaveCte,")
        SQL.AppendLine("       CTRCEmitido.Dt_EmissaoCTRCEmitido,")
        SQL.AppendLine("       CTRCEmitido.Dt_EmissaoNF,")
        SQL.AppendLine("       CTRCEmitido.Ic_Sincronizado,")
        SQL.AppendLine("       CTRCEmitido.No_CTRCEmitido,")
        SQL.AppendLine("       CTRCEmitido.No_ModalidadeFrete,")
        SQL.AppendLine("       CTRCEmitido.No_Nf,")
        SQL.AppendLine("       CTRCEmitido.Vl_BaseCalculoIcms,")
        SQL.AppendLine("       CTRCEmitido.Vl_Frete,")
        SQL.AppendLine("       CTRCEmitido.Vl_Icms,")
        SQL.AppendLine("       CTRCEmitido.Vl_Isenta,")
        SQL.AppendLine("       CTRCEmitido.Vl_Nf,")
        SQL.AppendLine("       CTRCEmitido.Vl_Outras,")
        ' BINARY_CHECKSUM(*) is taken over all columns of the table, not only those listed, so it
        ' also changes when a column outside the list changes, such as No_CheckSumPAF.
        ' _obterNoCheckSumSQLSelect returns the same expression alone, so the two values are
        ' comparable for a given row.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   CTRCEmitido")

        '=============================================================================='
        Dim Where As Boolean = Nothing
        If CdPessoaUsuaria <> Nothing Then
            If Where = Nothing Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' Placeholder names in the selects have no underscore (@CdPessoaUsuaria), unlike the
            ' DML statements below (@Cd_PessoaUsuaria). The command for a select therefore needs
            ' these exact names, and only for the filters that were emitted.
            SQL.AppendLine("CTRCEmitido.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoCtrc <> Nothing Then
            If Where = Nothing Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CTRCEmitido.Cd_TipoCtrc=@CdTipoCtrc")
        End If
        If NoCTRCEmitido <> Nothing Then
            If Where = Nothing Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CTRCEmitido.No_CTRCEmitido=@NoCTRCEmitido")
        End If
        If CdCliente <> Nothing Then
            If Where = Nothing Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CTRCEmitido.Cd_Cliente=@CdCliente")
        End If
        If CdClienteNF <> Nothing Then
            If Where = Nothing Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CTRCEmitido.Cd_ClienteNF=@CdClienteNF")
        End If
        ' Both ends of the range must be set. If only one date is given, the whole emission-date
        ' filter is dropped rather than made open-ended. Between includes both limits.
        If DtEmissaoCTRCEmitidoInicial <> Nothing And DtEmissaoCTRCEmitidoFinal <> Nothing Then
            If Where = Nothing Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CTRCEmitido.Dt_EmissaoCTRCEmitido Between @DtEmissaoCTRCEmitidoInicial AND @DtEmissaoCTRCEmitidoFinal")
        End If
        ' Follows the same both-ends rule as the emission range above, applied to the NF date;
        ' when both ranges are given, they are joined with And.
        If DtEmissaoNFInicial <> Nothing And DtEmissaoNFFinal <> Nothing Then
            If Where = Nothing Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CTRCEmitido.Dt_EmissaoNF Between @DtEmissaoNFInicial AND @DtEmissaoNFFinal")
        End If


        Return SQL.ToString

    End Function


    ''' <summary>
    ''' Uses the same column list and filter logic as _consultarSQLSelect, restricted to the three
    ''' key columns; with all three non-zero it targets a single row. The arguments are ByRef but
    ''' are only read, so nothing is written back to the caller. If all three are 0, no WHERE is
    ''' emitted and every row is returned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, _
                                           ByRef CdTipoCtrc As Integer, _
                                           ByRef NoCTRCEmitido As Integer) As String

        Dim SQL As New StringBuilder

        '=============================================================================='
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       CTRCEmitido.Cd_Cfop,")
        SQL.AppendLine("       CTRCEmitido.Cd_Cliente,")
        SQL.AppendLine("       CTRCEmitido.Cd_ClienteNF,")
        SQL.AppendLine("       CTRCEmitido.Cd_PessoaUsuaria,")
        SQL.AppendLine("       CTRCEmitido.Cd_TipoCtrc,")
        SQL.AppendLine("       CTRCEmitido.Cd_TipoNF,")
        SQL.AppendLine("       CTRCEmitido.Ds_ChaveCte,")
        SQL.AppendLine("       CTRCEmitido.Dt_EmissaoCTRCEmitido,")
        SQL.AppendLine("       CTRCEmitido.Dt_EmissaoNF,")
        SQL.AppendLine("       CTRCEmitido.Ic_Sincronizado,")
        SQL.AppendLine("       CTRCEmitido.No_CTRCEmitido,")
        SQL.AppendLine("       CTRCEmitido.No_ModalidadeFrete,")
        SQL.AppendLine("       CTRCEmitido.No_Nf,")
        SQL.AppendLine("       CTRCEmitido.Vl_BaseCalculoIcms,")
        SQL.AppendLine("       CTRCEmitido.Vl_Frete,")
        SQL.AppendLine("       CTRCEmitido.Vl_Icms,")
        SQL.AppendLine("       CTRCEmitido.Vl_Isenta,")
        SQL.AppendLine("       CTRCEmitido.Vl_Nf,")
        SQL.AppendLine("       CTRCEmitido.Vl_Outras,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   CTRCEmitido")

        '=============================================================================='
        Dim Where As Boolean = Nothing
        If CdPessoaUsuaria <> Nothing Then
            If Where = Nothing Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CTRCEmitido.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoCtrc <> Nothing Then
            If Where = Nothing Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CTRCEmitido.Cd_TipoCtrc=@CdTipoCtrc")
        End If
        If NoCTRCEmitido <> Nothing Then
            If Where = Nothing Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CTRCEmitido.No_CTRCEmitido=@NoCTRCEmitido")
        End If

        Return SQL.ToString

    End Function


    ''' <summary>
    ''' Returns the same columns as _obterSQLSelect, but without the checksum and with
    ''' Cd_PessoaUsuaria first. A caller reading by column name gets the same values from both; a
    ''' caller reading by position does not.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, _
                                            ByRef CdTipoCtrc As Integer, _
                                            ByRef NoCTRCEmitido As Integer) As String
        Dim SQL As New StringBuilder
        '=============================================================================='
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       CTRCEmitido.Cd_PessoaUsuaria,")
        SQL.AppendLine("       CTRCEmitido.Cd_Cfop,")
        SQL.AppendLine("       CTRCEmitido.Cd_Cliente,")
        SQL.AppendLine("       CTRCEmitido.Cd_ClienteNF,")
        SQL.AppendLine("       CTRCEmitido.Cd_TipoCtrc,")
        SQL.AppendLine("       CTRCEmitido.Cd_TipoNF,")
        SQL.AppendLine("       CTRCEmitido.Ds_ChaveCte,")
        SQL.AppendLine("       CTRCEmitido.Dt_EmissaoCTRCEmitido,")
        SQL.AppendLine("       CTRCEmitido.Dt_EmissaoNF,")
        SQL.AppendLine("       CTRCEmitido.Ic_Sincronizado,")
        SQL.AppendLine("       CTRCEmitido.No_CTRCEmitido,")
        SQL.AppendLine("       CTRCEmitido.No_ModalidadeFrete,")
        SQL.AppendLine("       CTRCEmitido.No_Nf,")
        SQL.AppendLine("       CTRCEmitido.Vl_BaseCalculoIcms,")
        SQL.AppendLine("       CTRCEmitido.Vl_Frete,")
        SQL.AppendLine("       CTRCEmitido.Vl_Icms,")
        SQL.AppendLine("       CTRCEmitido.Vl_Isenta,")
        SQL.AppendLine("       CTRCEmitido.Vl_Nf,")
        SQL.AppendLine("       CTRCEmitido.Vl_Outras")
        SQL.AppendLine("FROM   CTRCEmitido")
        '=============================================================================='
        Dim Where As Boolean = Nothing
        If CdPessoaUsuaria <> Nothing Then
            If Where = Nothing Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CTRCEmitido.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoCtrc <> Nothing Then
            If Where = Nothing Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CTRCEmitido.Cd_TipoCtrc=@CdTipoCtrc")
        End If
        If NoCTRCEmitido <> Nothing Then
            If Where = Nothing Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CTRCEmitido.No_CTRCEmitido=@NoCTRCEmitido")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns only the row checksum, filtered on the key the same way as the other selects. A zero
    ''' key argument drops that filter, so with fewer than three keys set, several rows and
    ''' checksums can come back.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, _
                                                     ByRef CdTipoCtrc As Integer, _
                                                     ByRef NoCTRCEmitido As Integer) As String

        Dim SQL As New StringBuilder
        '=============================================================================='
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   CTRCEmitido")

        '=============================================================================='
        Dim Where As Boolean = Nothing
        If CdPessoaUsuaria <> Nothing Then
            If Where = Nothing Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CTRCEmitido.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoCtrc <> Nothing Then
            If Where = Nothing Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CTRCEmitido.Cd_TipoCtrc=@CdTipoCtrc")
        End If
        If NoCTRCEmitido <> Nothing Then
            If Where = Nothing Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CTRCEmitido.No_CTRCEmitido=@NoCTRCEmitido")
        End If

        Return SQL.ToString

    End Function

#End Region

#Region "DMLsSQL"

    ''' <summary>
    ''' Inserts every column named in the selects, bound through @ names that copy the column names
    ''' including underscores. No_CheckSumPAF is not given a value here, so
    ''' _selectUpDateCheckSumDeRegistroPAFSQL has to run for the new key before
    ''' _selectValidarCheckSumDeRegistroPAFSQL can return zero for it.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("INSERT INTO CTRCEmitido")
        SQL.AppendLine("           (Cd_Cfop")
        SQL.AppendLine("           ,Cd_Cliente")
        SQL.AppendLine("           ,Cd_ClienteNF")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_TipoCtrc")
        SQL.AppendLine("           ,Cd_TipoNF")
        SQL.AppendLine("           ,Ds_ChaveCte")
        SQL.AppendLine("           ,Dt_EmissaoCTRCEmitido")
        SQL.AppendLine("           ,Dt_EmissaoNF")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_CTRCEmitido")
        SQL.AppendLine("           ,No_ModalidadeFrete")
        SQL.AppendLine("           ,No_Nf")
        SQL.AppendLine("           ,Vl_BaseCalculoIcms")
        SQL.AppendLine("           ,Vl_Frete")
        SQL.AppendLine("           ,Vl_Icms")
        SQL.AppendLine("           ,Vl_Isenta")
        SQL.AppendLine("           ,Vl_Nf")
        SQL.AppendLine("           ,Vl_Outras)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Cfop")
        SQL.AppendLine("           ,@Cd_Cliente")
        SQL.AppendLine("           ,@Cd_ClienteNF")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Cd_TipoCtrc")
        SQL.AppendLine("           ,@Cd_TipoNF")
        SQL.AppendLine("           ,@Ds_ChaveCte")
        SQL.AppendLine("           ,@Dt_EmissaoCTRCEmitido")
        SQL.AppendLine("           ,@Dt_EmissaoNF")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@No_CTRCEmitido")
        SQL.AppendLine("           ,@No_ModalidadeFrete")
        SQL.AppendLine("           ,@No_Nf")
        SQL.AppendLine("           ,@Vl_BaseCalculoIcms")
        SQL.AppendLine("           ,@Vl_Frete")
        SQL.AppendLine("           ,@Vl_Icms")
        SQL.AppendLine("           ,@Vl_Isenta")
        SQL.AppendLine("           ,@Vl_Nf")
        SQL.AppendLine("           ,@Vl_Outras)")

        Return SQL.ToString

    End Function


    ''' <summary>
    ''' The three key columns appear only in the WHERE clause, so an update cannot change a row's
    ''' identity; moving a record to another key takes a delete and an insert. Every other column is
    ''' overwritten, so the caller must supply all parameters, not just the changed ones.
    ''' No_CheckSumPAF is not touched, so the stored value reflects the old data until it is
    ''' recomputed.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("Update CTRCEmitido")
        SQL.AppendLine("SET    Cd_Cfop = @Cd_Cfop")
        SQL.AppendLine("      ,Cd_Cliente = @Cd_Cliente")
        SQL.AppendLine("      ,Cd_ClienteNF = @Cd_ClienteNF")
        SQL.AppendLine("      ,Cd_TipoNF = @Cd_TipoNF")
        SQL.AppendLine("      ,Ds_ChaveCte = @Ds_ChaveCte")
        SQL.AppendLine("      ,Dt_EmissaoCTRCEmitido = @Dt_EmissaoCTRCEmitido")
        SQL.AppendLine("      ,Dt_EmissaoNF = @Dt_EmissaoNF")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,No_ModalidadeFrete = @No_ModalidadeFrete")
        SQL.AppendLine("      ,No_Nf = @No_Nf")
        SQL.AppendLine("      ,Vl_BaseCalculoIcms = @Vl_BaseCalculoIcms")
        SQL.AppendLine("      ,Vl_Frete = @Vl_Frete")
        SQL.AppendLine("      ,Vl_Icms = @Vl_Icms")
        SQL.AppendLine("      ,Vl_Isenta = @Vl_Isenta")
        SQL.AppendLine("      ,Vl_Nf = @Vl_Nf")
        SQL.AppendLine("      ,Vl_Outras = @Vl_Outras")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_TipoCtrc = @Cd_TipoCtrc")
        SQL.AppendLine("       And No_CTRCEmitido = @No_CTRCEmitido")
        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Removes only rows matching all three key values. A delete changes the row count that
    ''' _selectValidarCheckSumDeTabelaPAFSQL compares with CheckSumTabela, so the table count must
    ''' be stored again afterwards for that check to return zero.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   CTRCEmitido")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_TipoCtrc = @Cd_TipoCtrc")
        SQL.AppendLine("       And No_CTRCEmitido = @No_CTRCEmitido")

        Return SQL.ToString

    End Function

#End Region

#Region "CheckSum_PAF"

    ''' <summary>
    ''' Stores in No_CheckSumPAF a checksum built from a fixed literal followed by the row's non-key
    ''' columns. This expression must stay identical, column for column and in the same order, to
    ''' the one in _selectValidarCheckSumDeRegistroPAFSQL, because a different list gives a
    ''' different value and every row would then fail validation. The key columns are not part of
    ''' it.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("Update CTRCEmitido")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_Cfop")
        SQL.AppendLine("      ,Cd_Cliente")
        SQL.AppendLine("      ,Cd_ClienteNF")
        SQL.AppendLine("      ,Cd_TipoNF")
        SQL.AppendLine("      ,Ds_ChaveCte")
        SQL.AppendLine("      ,Dt_EmissaoCTRCEmitido")
        SQL.AppendLine("      ,Dt_EmissaoNF")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,No_ModalidadeFrete")
        SQL.AppendLine("      ,No_Nf")
        SQL.AppendLine("      ,Vl_BaseCalculoIcms")
        SQL.AppendLine("      ,Vl_Frete")
        SQL.AppendLine("      ,Vl_Icms")
        SQL.AppendLine("      ,Vl_Isenta")
        SQL.AppendLine("      ,Vl_Nf")
        SQL.AppendLine("      ,Vl_Outras)")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_TipoCtrc = @Cd_TipoCtrc")
        SQL.AppendLine("       And No_CTRCEmitido = @No_CTRCEmitido")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' The stored value is the table's row count, not a hash. The statement updates an existing
    ''' CheckSumTabela row keyed by Nm_Tabela = 'CTRCEmitido'; if that row does not exist, nothing
    ''' is written and no error is raised.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM CTRCEmitido)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'CTRCEmitido'")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns the current row count minus the count stored by _selectUpDateCheckSumDeTabelaPAFSQL,
    ''' where 0 means they agree. Example: 120 rows now against 118 stored gives 2, and 118 rows
    ''' against 120 stored gives -2. If the CheckSumTabela row is missing, the subquery yields NULL
    ''' and so does the result. Only the count is compared, so an update, or a delete paired with an
    ''' insert, leaves the difference at 0.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'CTRCEmitido') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   CTRCEmitido")

        Return SQL.ToString

    End Function


    ''' <summary>
    ''' Recomputes the same expression as _selectUpDateCheckSumDeRegistroPAFSQL for one key and
    ''' subtracts it from the stored No_ChecksumPAF; 0 means the listed columns match what they held
    ''' when the value was last stored. A row whose No_ChecksumPAF is NULL gives NULL, and a key
    ''' with no row gives no result row at all, so callers must handle both cases as well as a
    ''' non-zero difference.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_Cfop")
        SQL.AppendLine("      ,Cd_Cliente")
        SQL.AppendLine("      ,Cd_ClienteNF")
        SQL.AppendLine("      ,Cd_TipoNF")
        SQL.AppendLine("      ,Ds_ChaveCte")
        SQL.AppendLine("      ,Dt_EmissaoCTRCEmitido")
        SQL.AppendLine("      ,Dt_EmissaoNF")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,No_ModalidadeFrete")
        SQL.AppendLine("      ,No_Nf")
        SQL.AppendLine("      ,Vl_BaseCalculoIcms")
        SQL.AppendLine("      ,Vl_Frete")
        SQL.AppendLine("      ,Vl_Icms")
        SQL.AppendLine("      ,Vl_Isenta")
        SQL.AppendLine("      ,Vl_Nf")
        SQL.AppendLine("      ,Vl_Outras)")
        SQL.AppendLine("FROM   CTRCEmitido")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_TipoCtrc = @Cd_TipoCtrc")
        SQL.AppendLine("       And No_CTRCEmitido = @No_CTRCEmitido")

        Return SQL.ToString

    End Function

#End Region

End Class
