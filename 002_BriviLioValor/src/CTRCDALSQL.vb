' Builds the SQL Server command texts for the CTRC table and returns them as plain strings. None
' of these methods opens a connection or binds values, so the caller must add parameters whose
' names match the placeholders in each string. The select builders add one WHERE condition for
' each argument that holds a non-default value and chain them with And, so a call with all
' defaults returns every row. Insert, update, delete and the duplicate check all identify a row by
' the same four columns: Cd_Fornecedor, Cd_PessoaUsuaria, Cd_TipoCtrc and No_Ctrc. Filter
' placeholders drop the underscore (@CdFornecedor), while insert, update and delete keep it
' (@Cd_Fornecedor), so parameter names cannot be reused between the two groups.
Imports System.Text

Friend Class CTRCDALSQL
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Builds the search query behind the widest filter set in this class. Each optional argument
    ''' left at its default adds no condition. Every argument that is set adds exactly one
    ''' condition, in the fixed order of the checks below, so two calls with the same arguments
    ''' always produce identical text. The caller must bind only the parameters whose conditions
    ''' appear; binding extra ones is harmless to the text, but a missing one fails at execution.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(
    Optional CdFornecedor As Integer = 0,
    Optional CdFornecedorNF As Integer = 0,
    Optional NmFornecedor As String = "",
    Optional NmFornecedorNF As String = "",
    Optional CdPessoaUsuaria As Integer = 0,
    Optional CdTipoCtrc As Integer = 0,
    Optional DsChaveCte As String = "",
    Optional DtEmissaoCtrcInicial As Date = Nothing,
    Optional DtEmissaoCtrcFinal As Date = Nothing,
    Optional DtEmissaoNFInicial As Date = Nothing,
    Optional DtEmissaoNFFinal As Date = Nothing,
    Optional NoCtrc As Integer = 0,
    Optional NoNf As Integer = 0,
    Optional NoDespesa As Integer = 0
    ) As String

        ' The filtro flag records whether WHERE has been written yet. The first active condition
        ' opens the clause and each later one is prefixed with And. For example, CdFornecedor = 5
        ' and NoCtrc = 12 with everything else at default yield "WHERE
        ' CTRC.Cd_Fornecedor=@CdFornecedor" followed by "And CTRC.No_Ctrc=@NoCtrc".
        Dim sql As New StringBuilder : Dim filtro As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       CTRC.Cd_Cfop,")
        sql.AppendLine("       CTRC.Cd_Fornecedor,")
        sql.AppendLine("       CTRC.Cd_FornecedorNF,")
        sql.AppendLine("       CTRC.Cd_PessoaUsuaria,")
        sql.AppendLine("       CTRC.Cd_TipoCtrc,")
        sql.AppendLine("       CTRC.Cd_TipoNF,")
        sql.AppendLine("       CTRC.Ds_ChaveCte,")
        sql.AppendLine("       CTRC.Dt_EmissaoCtrc,")
        sql.AppendLine("       CTRC.Dt_EmissaoNF,")
        sql.AppendLine("       CTRC.Ic_Sincronizado,")
        sql.AppendLine("       CTRC.No_Ctrc,")
        sql.AppendLine("       CTRC.No_ModalidadeFrete,")
        sql.AppendLine("       CTRC.No_Nf,")
        sql.AppendLine("       CTRC.Vl_BaseCalculoIcms,")
        sql.AppendLine("       CTRC.Vl_Frete,")
        sql.AppendLine("       CTRC.Vl_Icms,")
        sql.AppendLine("       CTRC.Vl_Isenta,")
        sql.AppendLine("       CTRC.Vl_Nf,")
        sql.AppendLine("       CTRC.Vl_Outras,")
        sql.AppendLine("       CTRC.Ds_ChaveNfe,")
        sql.AppendLine("       CTRC.No_Despesa,")
        sql.AppendLine("       TipoNF.Ds_TipoNF,")
        sql.AppendLine("       Pessoa.Nm_Pessoa As Nm_Fornecedor,")
        sql.AppendLine("       PessoaNF.Nm_Pessoa As Nm_FornecedorNF,")
        ' BINARY_CHECKSUM(*) is computed over every column of the tables in the FROM clause for
        ' that row, joined tables included. It gives each result row a single number that changes
        ' when any of those column values changes.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   CTRC")
        ' LEFT JOIN keeps CTRC rows that have no matching TipoNF. For such rows Ds_TipoNF comes
        ' back NULL instead of the CTRC row being dropped. The match needs both the owning user
        ' and the type code to agree.
        sql.AppendLine("       LEFT JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = CTRC.Cd_PessoaUsuaria")
        sql.AppendLine("       And TipoNF.Cd_TipoNF = CTRC.Cd_TipoNF")
        ' Pessoa is joined twice, once plainly for the supplier and once under the alias PessoaNF
        ' for the invoice supplier. The aliases are what let Nm_Pessoa be returned under two
        ' distinct names.
        sql.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = CTRC.Cd_Fornecedor")
        sql.AppendLine("       LEFT JOIN Pessoa As PessoaNF On PessoaNF.Cd_Pessoa = CTRC.Cd_FornecedorNF")

        ' For an Integer, "<> Nothing" compares against 0. A zero argument therefore means "do not
        ' filter", and these filters can never select rows whose key value is actually 0.
        If CdFornecedor <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CTRC.Cd_Fornecedor=@CdFornecedor")
        End If
        If CdFornecedorNF <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CTRC.Cd_FornecedorNF=@CdFornecedorNF")
        End If

        ' VB string comparison treats Nothing as equal to String.Empty, so both Nothing and ""
        ' skip this filter. A string of only spaces still counts as set.
        If NmFornecedor <> String.Empty Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If
            ' The parameter is used as the Like pattern exactly as bound. Nothing here adds
            ' wildcards, so a partial-name search needs the caller to supply them, or it degrades
            ' to an exact match.
            sql.AppendLine("Pessoa.Nm_Pessoa Like @NmFornecedor")
        End If

        If NmFornecedorNF <> String.Empty Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PessoaNF.Nm_Pessoa Like @NmFornecedorNF")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CTRC.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdTipoCtrc <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CTRC.Cd_TipoCtrc=@CdTipoCtrc")
        End If

        ' Unlike the name filters, this key is trimmed before the test. A value made only of
        ' spaces is therefore treated as absent.
        If DsChaveCte IsNot Nothing AndAlso DsChaveCte.Trim <> "" Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If

            ' Upper is applied only to the column. For a case-insensitive match, the bound
            ' @DsChaveCte value must already be upper case.
            sql.AppendLine("Upper(CTRC.Ds_ChaveCte) Like @DsChaveCte")
        End If

        ' The date range is applied only when both ends are set. Nothing for a Date is the type's
        ' default value, so a call that sets only the start date or only the end date adds no date
        ' condition at all.
        If DtEmissaoCtrcInicial <> Nothing And DtEmissaoCtrcFinal <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Between includes both ends. If the start date is later than the end date, the
            ' condition matches no rows rather than raising an error.
            sql.AppendLine("CTRC.Dt_EmissaoCtrc Between @DtEmissaoCtrcInicial AND @DtEmissaoCtrcFinal")
        End If

        If DtEmissaoNFInicial <> Nothing And DtEmissaoNFFinal <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CTRC.Dt_EmissaoNF Between @DtEmissaoNFInicial AND @DtEmissaoNFFinal")
        End If

        If NoCtrc <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CTRC.No_Ctrc=@NoCtrc")
        End If

        If NoNf <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CTRC.No_Nf=@NoNf")
        End If

        If NoDespesa <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CTRC.No_Despesa=@NoDespesa")
        End If

        ' When no argument is set, the text ends after the joins and the query returns every CTRC
        ' row.
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Builds the single-record lookup: the same columns and joins as the search query, but
    ''' filtered only by the four key columns. The ByRef arguments are only read, never assigned, so
    ''' the caller's variables are left unchanged. Any key left at 0 is omitted from the WHERE
    ''' clause, which widens the match beyond one record.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdFornecedor As Integer,
    ByRef CdPessoaUsuaria As Integer,
    ByRef CdTipoCtrc As Integer,
    ByRef NoCtrc As Integer
    ) As String

        Dim sql As New StringBuilder : Dim filtro As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       CTRC.Cd_Cfop,")
        sql.AppendLine("       CTRC.Cd_Fornecedor,")
        sql.AppendLine("       CTRC.Cd_FornecedorNF,")
        sql.AppendLine("       CTRC.Cd_PessoaUsuaria,")
        sql.AppendLine("       CTRC.Cd_TipoCtrc,")
        sql.AppendLine("       CTRC.Cd_TipoNF,")
        sql.AppendLine("       CTRC.Ds_ChaveCte,")
        sql.AppendLine("       CTRC.Dt_EmissaoCtrc,")
        sql.AppendLine("       CTRC.Dt_EmissaoNF,")
        sql.AppendLine("       CTRC.Ic_Sincronizado,")
        sql.AppendLine("       CTRC.No_Ctrc,")
        sql.AppendLine("       CTRC.No_ModalidadeFrete,")
        sql.AppendLine("       CTRC.No_Nf,")
        sql.AppendLine("       CTRC.Vl_BaseCalculoIcms,")
        sql.AppendLine("       CTRC.Vl_Frete,")
        sql.AppendLine("       CTRC.Vl_Icms,")
        sql.AppendLine("       CTRC.Vl_Isenta,")
        sql.AppendLine("       CTRC.Vl_Nf,")
        sql.AppendLine("       CTRC.Vl_Outras,")
        sql.AppendLine("       CTRC.Ds_ChaveNfe,")
        sql.AppendLine("       CTRC.No_Despesa,")
        sql.AppendLine("       TipoNF.Ds_TipoNF,")
        sql.AppendLine("       Pessoa.Nm_Pessoa As Nm_Fornecedor,")
        sql.AppendLine("       PessoaNF.Nm_Pessoa As Nm_FornecedorNF,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   CTRC")
        ' The TipoNF join again requires both the user and the type code to match, as in the
        ' search query.
        sql.AppendLine("       LEFT JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = CTRC.Cd_PessoaUsuaria")
        sql.AppendLine("                       And TipoNF.Cd_TipoNF = CTRC.Cd_TipoNF")
        sql.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = CTRC.Cd_Fornecedor")
        sql.AppendLine("       LEFT JOIN Pessoa As PessoaNF On PessoaNF.Cd_Pessoa = CTRC.Cd_FornecedorNF")

        ' Same WHERE/And chaining as the search query. With all four keys non-zero, the result is
        ' one equality per key column, matching the WHERE used by update and delete.
        If CdFornecedor <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CTRC.Cd_Fornecedor=@CdFornecedor")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CTRC.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdTipoCtrc <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CTRC.Cd_TipoCtrc=@CdTipoCtrc")
        End If

        If NoCtrc <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CTRC.No_Ctrc=@NoCtrc")
        End If
        ' Returns the SELECT without WHERE when all four keys are 0.
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Builds an existence-check query that reads CTRC alone: no joins, no supplier names and no
    ''' checksum column. A returned row shows only that a record with the given non-zero keys is
    ''' present.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdFornecedor As Integer,
    ByRef CdPessoaUsuaria As Integer,
    ByRef CdTipoCtrc As Integer,
    ByRef NoCtrc As Integer
    ) As String

        Dim sql As New StringBuilder : Dim filtro As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       CTRC.Cd_PessoaUsuaria,")
        sql.AppendLine("       CTRC.Cd_Cfop,")
        sql.AppendLine("       CTRC.Cd_Fornecedor,")
        sql.AppendLine("       CTRC.Cd_FornecedorNF,")
        sql.AppendLine("       CTRC.Cd_TipoCtrc,")
        sql.AppendLine("       CTRC.Cd_TipoNF,")
        sql.AppendLine("       CTRC.Ds_ChaveCte,")
        sql.AppendLine("       CTRC.Dt_EmissaoCtrc,")
        sql.AppendLine("       CTRC.Dt_EmissaoNF,")
        sql.AppendLine("       CTRC.Ic_Sincronizado,")
        sql.AppendLine("       CTRC.No_Ctrc,")
        sql.AppendLine("       CTRC.No_ModalidadeFrete,")
        sql.AppendLine("       CTRC.No_Nf,")
        sql.AppendLine("       CTRC.Vl_BaseCalculoIcms,")
        sql.AppendLine("       CTRC.Vl_Frete,")
        sql.AppendLine("       CTRC.Vl_Icms,")
        sql.AppendLine("       CTRC.Vl_Isenta,")
        sql.AppendLine("       CTRC.Vl_Nf,")
        sql.AppendLine("       CTRC.Vl_Outras,")
        sql.AppendLine("       CTRC.Ds_ChaveNfe,")
        sql.AppendLine("       CTRC.No_Despesa")
        ' Without joins, a row is returned even when its TipoNF or supplier records are missing,
        ' unlike the checksum lookup below.
        sql.AppendLine("FROM   CTRC")

        ' Zero keys are skipped here too, so passing 0 for every key makes the query match the
        ' whole table.
        If CdFornecedor <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CTRC.Cd_Fornecedor=@CdFornecedor")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CTRC.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdTipoCtrc <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CTRC.Cd_TipoCtrc=@CdTipoCtrc")
        End If

        If NoCtrc <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CTRC.No_Ctrc=@NoCtrc")
        End If
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Returns only the BINARY_CHECKSUM of the matching row, filtered by the same four keys as the
    ''' single-record lookup. A caller can compare it with the No_CheckSum value read earlier to
    ''' tell whether the row changed in between.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdFornecedor As Integer,
    ByRef CdPessoaUsuaria As Integer,
    ByRef CdTipoCtrc As Integer,
    ByRef NoCtrc As Integer
    ) As String

        Dim sql As New StringBuilder : Dim filtro As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   CTRC")
        ' This query uses INNER JOIN on TipoNF where the other selects use LEFT JOIN. A CTRC row
        ' with no matching TipoNF therefore produces no checksum row here, even though the other
        ' selects return it.
        sql.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = CTRC.Cd_PessoaUsuaria")
        sql.AppendLine("                        And TipoNF.Cd_TipoNF = CTRC.Cd_TipoNF")
        sql.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = CTRC.Cd_Fornecedor")
        sql.AppendLine("       LEFT JOIN Pessoa As PessoaNF On PessoaNF.Cd_Pessoa = CTRC.Cd_FornecedorNF")

        ' Zero-valued keys are omitted from the filter, exactly as in the other key-based selects.
        If CdFornecedor <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CTRC.Cd_Fornecedor=@CdFornecedor")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CTRC.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdTipoCtrc <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CTRC.Cd_TipoCtrc=@CdTipoCtrc")
        End If

        If NoCtrc <> Nothing Then
            If filtro = False Then
                sql.AppendLine("WHERE    ")
                filtro = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("CTRC.No_Ctrc=@NoCtrc")
        End If
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Inserts one CTRC row from 21 named parameters, one per listed column, each named after its
    ''' column with the underscore kept. The column and value lists must stay in the same order and
    ''' have the same count. No_CheckSumPAF is not part of the insert.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder
        sql.AppendLine("INSERT INTO CTRC")
        sql.AppendLine("           (Cd_Cfop")
        sql.AppendLine("           ,Cd_Fornecedor")
        sql.AppendLine("           ,Cd_FornecedorNF")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_TipoCtrc")
        sql.AppendLine("           ,Cd_TipoNF")
        sql.AppendLine("           ,Ds_ChaveCte")
        sql.AppendLine("           ,Dt_EmissaoCtrc")
        sql.AppendLine("           ,Dt_EmissaoNF")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_Ctrc")
        sql.AppendLine("           ,No_ModalidadeFrete")
        sql.AppendLine("           ,No_Nf")
        sql.AppendLine("           ,Vl_BaseCalculoIcms")
        sql.AppendLine("           ,Vl_Frete")
        sql.AppendLine("           ,Vl_Icms")
        sql.AppendLine("           ,Vl_Isenta")
        sql.AppendLine("           ,Vl_Nf")
        sql.AppendLine("           ,Vl_Outras")
        sql.AppendLine("           ,Ds_ChaveNfe")
        sql.AppendLine("           ,No_Despesa)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_Cfop")
        sql.AppendLine("           ,@Cd_Fornecedor")
        sql.AppendLine("           ,@Cd_FornecedorNF")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_TipoCtrc")
        sql.AppendLine("           ,@Cd_TipoNF")
        sql.AppendLine("           ,@Ds_ChaveCte")
        sql.AppendLine("           ,@Dt_EmissaoCtrc")
        sql.AppendLine("           ,@Dt_EmissaoNF")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_Ctrc")
        sql.AppendLine("           ,@No_ModalidadeFrete")
        sql.AppendLine("           ,@No_Nf")
        sql.AppendLine("           ,@Vl_BaseCalculoIcms")
        sql.AppendLine("           ,@Vl_Frete")
        sql.AppendLine("           ,@Vl_Icms")
        sql.AppendLine("           ,@Vl_Isenta")
        sql.AppendLine("           ,@Vl_Nf")
        sql.AppendLine("           ,@Vl_Outras")
        sql.AppendLine("           ,@Ds_ChaveNfe")
        sql.AppendLine("           ,@No_Despesa)")
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Updates every non-key column of one record. The four key columns appear only in the WHERE
    ''' clause, so this statement can never change a record's identity; that requires delete and
    ''' insert. All 21 parameters must be bound, because the statement has no optional parts.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Update CTRC")
        sql.AppendLine("SET    Cd_Cfop = @Cd_Cfop")
        sql.AppendLine("      ,Cd_FornecedorNF = @Cd_FornecedorNF")
        sql.AppendLine("      ,Cd_TipoNF = @Cd_TipoNF")
        sql.AppendLine("      ,Ds_ChaveCte = @Ds_ChaveCte")
        sql.AppendLine("      ,Dt_EmissaoCtrc = @Dt_EmissaoCtrc")
        sql.AppendLine("      ,Dt_EmissaoNF = @Dt_EmissaoNF")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,No_ModalidadeFrete = @No_ModalidadeFrete")
        sql.AppendLine("      ,No_Nf = @No_Nf")
        sql.AppendLine("      ,Vl_BaseCalculoIcms = @Vl_BaseCalculoIcms")
        sql.AppendLine("      ,Vl_Frete = @Vl_Frete")
        sql.AppendLine("      ,Vl_Icms = @Vl_Icms")
        sql.AppendLine("      ,Vl_Isenta = @Vl_Isenta")
        sql.AppendLine("      ,Vl_Nf = @Vl_Nf")
        sql.AppendLine("      ,Vl_Outras = @Vl_Outras")
        sql.AppendLine("      ,Ds_ChaveNfe =@Ds_ChaveNfe")
        sql.AppendLine("      ,No_Despesa =@No_Despesa")
        ' All four key parameters are required here. Unlike the select builders, nothing is
        ' skipped when a value is 0, so 0 is matched literally.
        sql.AppendLine("WHERE  Cd_Fornecedor = @Cd_Fornecedor")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoCtrc = @Cd_TipoCtrc")
        sql.AppendLine("       And No_Ctrc = @No_Ctrc")
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Deletes by the full four-column key, so at most the records sharing all four values are
    ''' removed. Parameters use the underscored names, as in insert and update.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   CTRC")
        sql.AppendLine("WHERE  Cd_Fornecedor = @Cd_Fornecedor")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoCtrc = @Cd_TipoCtrc")
        sql.AppendLine("       And No_Ctrc = @No_Ctrc")
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Aims to store, in No_CheckSumPAF of one record, a checksum over the listed non-key columns.
    ''' The record to update is picked by the four-column key.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Update CTRC")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_Cfop")
        sql.AppendLine("      ,Cd_FornecedorNF")
        sql.AppendLine("      ,Cd_TipoNF")
        sql.AppendLine("      ,Dt_EmissaoCtrc")
        sql.AppendLine("      ,Dt_EmissaoNF")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,No_ModalidadeFrete")
        sql.AppendLine("      ,No_Nf")
        sql.AppendLine("      ,Vl_BaseCalculoIcms")
        sql.AppendLine("      ,Vl_Frete")
        sql.AppendLine("      ,Vl_Icms")
        sql.AppendLine("      ,Vl_Isenta")
        sql.AppendLine("      ,Vl_Nf")
        sql.AppendLine("      ,Vl_Outras")

        ' Uses the same four-key WHERE as update and delete, so the stored checksum belongs to
        ' exactly the record those statements touch.
        sql.AppendLine("WHERE  Cd_Fornecedor = @Cd_Fornecedor")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoCtrc = @Cd_TipoCtrc")
        sql.AppendLine("       And No_Ctrc = @No_Ctrc")
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Stores the current row count of CTRC in the CheckSumTabela row whose Nm_Tabela is 'CTRC'.
    ''' Its validation counterpart below compares a later count with this stored value.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        ' If CheckSumTabela has no 'CTRC' row, the UPDATE affects nothing and no count is stored.
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM CTRC)")
        sql.AppendLine("WHERE  Nm_Tabela = 'CTRC'")
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Returns the current CTRC row count minus the count last stored by the table update above. A
    ''' result of 0 means the count is unchanged. For example, a stored 10 against a current 12
    ''' gives 2, and a stored 10 against a current 8 gives -2.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql As New StringBuilder
        ' If CheckSumTabela has no 'CTRC' row, the subquery yields NULL and so does
        ' Qt_DiferencaCheckSum. A caller testing for 0 must also handle NULL.
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'CTRC') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   CTRC")
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Aims to subtract a freshly computed checksum of the listed columns from the stored
    ''' No_CheckSumPAF for one keyed record, so that a result of 0 would mean those columns are
    ''' unchanged.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_Cfop")
        sql.AppendLine("      ,Cd_FornecedorNF")
        sql.AppendLine("      ,Cd_TipoNF")
        sql.AppendLine("      ,Dt_EmissaoCtrc")
        sql.AppendLine("      ,Dt_EmissaoNF")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,No_ModalidadeFrete")
        sql.AppendLine("      ,No_Nf")
        sql.AppendLine("      ,Vl_BaseCalculoIcms")
        sql.AppendLine("      ,Vl_Frete")
        sql.AppendLine("      ,Vl_Icms")
        sql.AppendLine("      ,Vl_Isenta")
        sql.AppendLine("      ,Vl_Nf")
        sql.AppendLine("      ,Vl_Outras")
        sql.AppendLine("WHERE  Cd_Fornecedor = @Cd_Fornecedor")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoCtrc = @Cd_TipoCtrc")
        sql.AppendLine("       And No_Ctrc = @No_Ctrc")
        Return sql.ToString
    End Function
    Friend Shared Function ValidarInclusao() As String
        Dim sql As New StringBuilder

        ' The message is built in SQL by converting No_CTRC to text and concatenating it. For
        ' example, number 123 gives "CTRC Nº 123  ja esta cadastrada ", and the caller reads it
        ' from the Ds_Validacao column.
        sql.AppendLine(" Select 'CTRC Nº ' + Convert(Varchar,CTRC.No_CTRC) + '  ja esta cadastrada '  As Ds_Validacao")
        sql.AppendLine(" From CTRC")
        sql.AppendLine(" Where CTRC.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine(" And CTRC.Cd_Fornecedor = @CdFornecedor")
        sql.AppendLine(" And CTRC.Cd_TipoCtrc = @CdTipoCtrc")
        sql.AppendLine(" And CTRC.No_CTRC = @NoCtrc")

        Return sql.ToString
    End Function
End Class
