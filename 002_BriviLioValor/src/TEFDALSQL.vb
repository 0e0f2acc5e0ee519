' Builds SQL Server command text for the TEF and TEFHouse tables as plain strings; nothing here
' opens a connection or runs a query. Each shared function appends lines to a StringBuilder and
' returns the text, leaving the caller to create the command and bind every @-named parameter the
' text mentions. The select builders add a WHERE clause only for filters given a non-zero or
' non-blank value, joining later ones with And. For TEF, paired update and validate statements
' keep a per-row checksum in No_CheckSumPAF and a row count in CheckSumTabela. A validation
' difference of zero is only expected once the matching update statement has run after the latest
' insert, update or delete.
Imports System.Data.SqlClient
Imports Microsoft
Imports System.Text
Imports BriviLio.Valor.Controlador

''' <summary>
''' Shared-only builders for the TEF table, where the update, delete and record checksum statements
''' identify a row by the three columns Cd_PessoaUsuaria, Ds_TipoOperacao and No_Identificacao.
''' </summary>
Friend Class TEFDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim stbSQL As New StringBuilder

        Return stbSQL.ToString()

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsTipoOperacao As String = "", Optional ByVal NoIdentificacao As Integer = 0) As String

        Dim stbSQL As New StringBuilder
        ' Starts False and becomes True when the first filter writes WHERE, so each later filter
        ' is joined with And instead.
        Dim WhereJaFoiInserido As Boolean

        stbSQL.AppendLine("SELECT ")
        stbSQL.AppendLine("       TEF.Cd_PessoaUsuaria,")
        stbSQL.AppendLine("       TEF.Ds_Status,")
        stbSQL.AppendLine("       TEF.Ds_TipoOperacao,")
        stbSQL.AppendLine("       TEF.Dt_PreDatado,")
        stbSQL.AppendLine("       TEF.Dt_Transacao,")
        stbSQL.AppendLine("       TEF.Hr_TransacaoHost,")
        stbSQL.AppendLine("       TEF.Hr_TransacaoLocal,")
        stbSQL.AppendLine("       TEF.Ic_Sincronizado,")
        stbSQL.AppendLine("       TEF.Nm_Rede,")
        stbSQL.AppendLine("       TEF.No_Autorizacao,")
        stbSQL.AppendLine("       TEF.No_Identificacao,")
        stbSQL.AppendLine("       TEF.No_Lote,")
        stbSQL.AppendLine("       TEF.No_Recebimento,")
        stbSQL.AppendLine("       TEF.No_TipoParcelamento,")
        stbSQL.AppendLine("       TEF.No_TipoTransacao,")
        stbSQL.AppendLine("       TEF.No_Transacao,")
        stbSQL.AppendLine("       TEF.Qt_Parcelas,")
        ' SQL Server computes BINARY_CHECKSUM(*) across every column of the row, so No_CheckSum
        ' changes when stored values change. Different rows can still share a checksum, so an
        ' unchanged value does not strictly prove the row is unchanged.
        stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stbSQL.AppendLine("FROM   TEF")

        ' Zero means "no filter", so a Cd_PessoaUsuaria of 0 cannot be searched for on its own.
        If CdPessoaUsuaria <> 0 Then
            If Not WhereJaFoiInserido Then
                stbSQL.AppendLine("WHERE    ")
                WhereJaFoiInserido = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("TEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' Whitespace-only text counts as blank and adds no filter. Passing Nothing raises a
        ' NullReferenceException at Trim.
        If DsTipoOperacao.Trim <> "" Then
            If Not WhereJaFoiInserido Then
                stbSQL.AppendLine("WHERE    ")
                WhereJaFoiInserido = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            ' Upper is applied only to the column. The caller must pass an upper-case value and
            ' add any % wildcards it wants; without wildcards, Like matches the whole value.
            stbSQL.AppendLine("Upper(TEF.Ds_TipoOperacao) Like @DsTipoOperacao")
        End If
        If NoIdentificacao <> 0 Then
            If Not WhereJaFoiInserido Then
                stbSQL.AppendLine("WHERE    ")
                WhereJaFoiInserido = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("TEF.No_Identificacao=@NoIdentificacao")
        End If

        ' With every filter at zero or blank, no WHERE is written and the text selects the whole
        ' table.
        Return stbSQL.ToString()

    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect. The ByRef arguments are only read, never
    ''' assigned, so the caller's variables come back unchanged. Although all three are required, a
    ''' zero or blank value still drops its filter.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As String

        Dim stbSQL As New StringBuilder
        Dim WhereJaFoiInserido As Boolean

        stbSQL.AppendLine("SELECT ")
        stbSQL.AppendLine("       TEF.Cd_PessoaUsuaria,")
        stbSQL.AppendLine("       TEF.Ds_Status,")
        stbSQL.AppendLine("       TEF.Ds_TipoOperacao,")
        stbSQL.AppendLine("       TEF.Dt_PreDatado,")
        stbSQL.AppendLine("       TEF.Dt_Transacao,")
        stbSQL.AppendLine("       TEF.Hr_TransacaoHost,")
        stbSQL.AppendLine("       TEF.Hr_TransacaoLocal,")
        stbSQL.AppendLine("       TEF.Ic_Sincronizado,")
        stbSQL.AppendLine("       TEF.Nm_Rede,")
        stbSQL.AppendLine("       TEF.No_Autorizacao,")
        stbSQL.AppendLine("       TEF.No_Identificacao,")
        stbSQL.AppendLine("       TEF.No_Lote,")
        stbSQL.AppendLine("       TEF.No_Recebimento,")
        stbSQL.AppendLine("       TEF.No_TipoParcelamento,")
        stbSQL.AppendLine("       TEF.No_TipoTransacao,")
        stbSQL.AppendLine("       TEF.No_Transacao,")
        stbSQL.AppendLine("       TEF.Qt_Parcelas,")
        stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stbSQL.AppendLine("FROM   TEF")

        If CdPessoaUsuaria <> 0 Then
            If Not WhereJaFoiInserido Then
                stbSQL.AppendLine("WHERE    ")
                WhereJaFoiInserido = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("TEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DsTipoOperacao.Trim <> "" Then
            If Not WhereJaFoiInserido Then
                stbSQL.AppendLine("WHERE    ")
                WhereJaFoiInserido = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("Upper(TEF.Ds_TipoOperacao) Like @DsTipoOperacao")
        End If
        If NoIdentificacao <> 0 Then
            If Not WhereJaFoiInserido Then
                stbSQL.AppendLine("WHERE    ")
                WhereJaFoiInserido = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("TEF.No_Identificacao=@NoIdentificacao")
        End If

        Return stbSQL.ToString()

    End Function

    ''' <summary>
    ''' Same filters as _obterSQLSelect, but without the checksum column. This suits callers that
    ''' only test whether any row matches.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As String

        Dim stbSQL As New StringBuilder
        Dim WhereJaFoiInserido As Boolean

        stbSQL.AppendLine("SELECT ")
        stbSQL.AppendLine("       TEF.Cd_PessoaUsuaria,")
        stbSQL.AppendLine("       TEF.Ds_Status,")
        stbSQL.AppendLine("       TEF.Ds_TipoOperacao,")
        stbSQL.AppendLine("       TEF.Dt_PreDatado,")
        stbSQL.AppendLine("       TEF.Dt_Transacao,")
        stbSQL.AppendLine("       TEF.Hr_TransacaoHost,")
        stbSQL.AppendLine("       TEF.Hr_TransacaoLocal,")
        stbSQL.AppendLine("       TEF.Ic_Sincronizado,")
        stbSQL.AppendLine("       TEF.Nm_Rede,")
        stbSQL.AppendLine("       TEF.No_Autorizacao,")
        stbSQL.AppendLine("       TEF.No_Identificacao,")
        stbSQL.AppendLine("       TEF.No_Lote,")
        stbSQL.AppendLine("       TEF.No_Recebimento,")
        stbSQL.AppendLine("       TEF.No_TipoParcelamento,")
        stbSQL.AppendLine("       TEF.No_TipoTransacao,")
        stbSQL.AppendLine("       TEF.No_Transacao,")
        stbSQL.AppendLine("       TEF.Qt_Parcelas")
        stbSQL.AppendLine("FROM   TEF")

        If CdPessoaUsuaria <> 0 Then
            If Not WhereJaFoiInserido Then
                stbSQL.AppendLine("WHERE    ")
                WhereJaFoiInserido = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("TEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DsTipoOperacao.Trim <> "" Then
            If Not WhereJaFoiInserido Then
                stbSQL.AppendLine("WHERE    ")
                WhereJaFoiInserido = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("Upper(TEF.Ds_TipoOperacao) Like @DsTipoOperacao")
        End If
        If NoIdentificacao <> 0 Then
            If Not WhereJaFoiInserido Then
                stbSQL.AppendLine("WHERE    ")
                WhereJaFoiInserido = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("TEF.No_Identificacao=@NoIdentificacao")
        End If

        Return stbSQL.ToString()

    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*), one value per matching row. It is the same expression as
    ''' No_CheckSum in the full select, so the two results can be compared directly.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As String

        Dim stbSQL As New StringBuilder
        Dim WhereJaFoiInserido As Boolean

        stbSQL.AppendLine("SELECT ")
        stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stbSQL.AppendLine("FROM   TEF")

        If CdPessoaUsuaria <> 0 Then
            If Not WhereJaFoiInserido Then
                stbSQL.AppendLine("WHERE    ")
                WhereJaFoiInserido = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("TEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DsTipoOperacao.Trim <> "" Then
            If Not WhereJaFoiInserido Then
                stbSQL.AppendLine("WHERE    ")
                WhereJaFoiInserido = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("Upper(TEF.Ds_TipoOperacao) Like @DsTipoOperacao")
        End If
        If NoIdentificacao <> 0 Then
            If Not WhereJaFoiInserido Then
                stbSQL.AppendLine("WHERE    ")
                WhereJaFoiInserido = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("TEF.No_Identificacao=@NoIdentificacao")
        End If

        Return stbSQL.ToString()

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim stbSQL As New StringBuilder

        stbSQL.AppendLine("INSERT INTO TEF")
        stbSQL.AppendLine("           (Cd_PessoaUsuaria")
        stbSQL.AppendLine("           ,Ds_Status")
        stbSQL.AppendLine("           ,Ds_TipoOperacao")
        stbSQL.AppendLine("           ,Dt_PreDatado")
        stbSQL.AppendLine("           ,Dt_Transacao")
        stbSQL.AppendLine("           ,Hr_TransacaoHost")
        stbSQL.AppendLine("           ,Hr_TransacaoLocal")
        stbSQL.AppendLine("           ,Ic_Sincronizado")
        stbSQL.AppendLine("           ,Nm_Rede")
        stbSQL.AppendLine("           ,No_Autorizacao")
        stbSQL.AppendLine("           ,No_Identificacao")
        stbSQL.AppendLine("           ,No_Lote")
        stbSQL.AppendLine("           ,No_Recebimento")
        stbSQL.AppendLine("           ,No_TipoParcelamento")
        stbSQL.AppendLine("           ,No_TipoTransacao")
        stbSQL.AppendLine("           ,No_Transacao")
        stbSQL.AppendLine("           ,Qt_Parcelas)")
        stbSQL.AppendLine("VALUES")
        stbSQL.AppendLine("           (@Cd_PessoaUsuaria")
        stbSQL.AppendLine("           ,@Ds_Status")
        stbSQL.AppendLine("           ,@Ds_TipoOperacao")
        stbSQL.AppendLine("           ,@Dt_PreDatado")
        stbSQL.AppendLine("           ,@Dt_Transacao")
        stbSQL.AppendLine("           ,@Hr_TransacaoHost")
        stbSQL.AppendLine("           ,@Hr_TransacaoLocal")
        stbSQL.AppendLine("           ,@Ic_Sincronizado")
        stbSQL.AppendLine("           ,@Nm_Rede")
        stbSQL.AppendLine("           ,@No_Autorizacao")
        stbSQL.AppendLine("           ,@No_Identificacao")
        stbSQL.AppendLine("           ,@No_Lote")
        stbSQL.AppendLine("           ,@No_Recebimento")
        stbSQL.AppendLine("           ,@No_TipoParcelamento")
        stbSQL.AppendLine("           ,@No_TipoTransacao")
        stbSQL.AppendLine("           ,@No_Transacao")
        stbSQL.AppendLine("           ,@Qt_Parcelas)")

        Return stbSQL.ToString()

    End Function

    ''' <summary>
    ''' The three key columns appear only in WHERE, never in SET, so this statement cannot change a
    ''' row's key; that needs a delete followed by an insert. Matching is exact equality here,
    ''' unlike the Upper/Like filter in the select text.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim stbSQL As New StringBuilder

        stbSQL.AppendLine("Update TEF")
        stbSQL.AppendLine("SET    Ds_Status = @Ds_Status")
        stbSQL.AppendLine("      ,Dt_PreDatado = @Dt_PreDatado")
        stbSQL.AppendLine("      ,Dt_Transacao = @Dt_Transacao")
        stbSQL.AppendLine("      ,Hr_TransacaoHost = @Hr_TransacaoHost")
        stbSQL.AppendLine("      ,Hr_TransacaoLocal = @Hr_TransacaoLocal")
        stbSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        stbSQL.AppendLine("      ,Nm_Rede = @Nm_Rede")
        stbSQL.AppendLine("      ,No_Autorizacao = @No_Autorizacao")
        stbSQL.AppendLine("      ,No_Lote = @No_Lote")
        stbSQL.AppendLine("      ,No_Recebimento = @No_Recebimento")
        stbSQL.AppendLine("      ,No_TipoParcelamento = @No_TipoParcelamento")
        stbSQL.AppendLine("      ,No_TipoTransacao = @No_TipoTransacao")
        stbSQL.AppendLine("      ,No_Transacao = @No_Transacao")
        stbSQL.AppendLine("      ,Qt_Parcelas = @Qt_Parcelas")
        stbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbSQL.AppendLine("       And Ds_TipoOperacao = @Ds_TipoOperacao")
        stbSQL.AppendLine("       And No_Identificacao = @No_Identificacao")

        Return stbSQL.ToString()

    End Function

    ''' <summary>
    ''' Removes every row matching all three key values exactly. The CheckSumTabela count is not
    ''' adjusted here, so table validation differs by the number of rows deleted until the table
    ''' checksum update runs.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim stbSQL As New StringBuilder

        stbSQL.AppendLine("DELETE ")
        stbSQL.AppendLine("FROM   TEF")
        stbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbSQL.AppendLine("       And Ds_TipoOperacao = @Ds_TipoOperacao")
        stbSQL.AppendLine("       And No_Identificacao = @No_Identificacao")

        Return stbSQL.ToString()

    End Function

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM of a fixed string literal followed by the
    ''' fourteen non-key columns of the keyed row. The key columns are left out, so a row whose key
    ''' changed but whose other values did not keeps the same checksum.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim stbSQL As New StringBuilder

        stbSQL.AppendLine("Update TEF")
        ' The literal and the column list must stay identical, in content and order, to those in
        ' _selectValidarCheckSumDeRegistroPAFSQL. Changing either one makes every stored value
        ' disagree with the recomputed one.
        stbSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca', Ds_Status")
        stbSQL.AppendLine("      ,Dt_PreDatado")
        stbSQL.AppendLine("      ,Dt_Transacao")
        stbSQL.AppendLine("      ,Hr_TransacaoHost")
        stbSQL.AppendLine("      ,Hr_TransacaoLocal")
        stbSQL.AppendLine("      ,Ic_Sincronizado")
        stbSQL.AppendLine("      ,Nm_Rede")
        stbSQL.AppendLine("      ,No_Autorizacao")
        stbSQL.AppendLine("      ,No_Lote")
        stbSQL.AppendLine("      ,No_Recebimento")
        stbSQL.AppendLine("      ,No_TipoParcelamento")
        stbSQL.AppendLine("      ,No_TipoTransacao")
        stbSQL.AppendLine("      ,No_Transacao")
        stbSQL.AppendLine("      ,Qt_Parcelas)")
        stbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbSQL.AppendLine("       And Ds_TipoOperacao = @Ds_TipoOperacao")
        stbSQL.AppendLine("       And No_Identificacao = @No_Identificacao")

        Return stbSQL.ToString()

    End Function

    ''' <summary>
    ''' The table "checksum" is simply the row count of TEF, written into the CheckSumTabela row
    ''' named 'TEF'. If that row does not exist, the update affects nothing and no error is raised.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim stbSQL As New StringBuilder

        stbSQL.AppendLine("UPDATE CheckSumTabela")
        stbSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TEF)")
        stbSQL.AppendLine("WHERE  Nm_Tabela = 'TEF'")

        Return stbSQL.ToString()

    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count. Example: 12 rows with 11 stored gives
    ''' 1, meaning one more row than recorded, while zero means the counts agree. If CheckSumTabela
    ''' has no 'TEF' row, the subquery yields NULL and so does the result; if it has more than one,
    ''' SQL Server raises a subquery error.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim stbSQL As New StringBuilder

        stbSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        stbSQL.AppendLine("                             FROM   CheckSumTabela")
        stbSQL.AppendLine("                            WHERE  Nm_Tabela = 'TEF') As Qt_DiferencaCheckSum")
        stbSQL.AppendLine("FROM   TEF")

        Return stbSQL.ToString()

    End Function

    ''' <summary>
    ''' Returns the stored checksum minus a fresh one over the same literal and fourteen columns,
    ''' one value per matching row. Zero means those columns match what was last recorded, allowing
    ''' for checksum collisions. A row whose No_CheckSumPAF is still NULL, such as one inserted
    ''' without the record update, yields NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim stbSQL As New StringBuilder

        stbSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca', Ds_Status")
        stbSQL.AppendLine("      ,Dt_PreDatado")
        stbSQL.AppendLine("      ,Dt_Transacao")
        stbSQL.AppendLine("      ,Hr_TransacaoHost")
        stbSQL.AppendLine("      ,Hr_TransacaoLocal")
        stbSQL.AppendLine("      ,Ic_Sincronizado")
        stbSQL.AppendLine("      ,Nm_Rede")
        stbSQL.AppendLine("      ,No_Autorizacao")
        stbSQL.AppendLine("      ,No_Lote")
        stbSQL.AppendLine("      ,No_Recebimento")
        stbSQL.AppendLine("      ,No_TipoParcelamento")
        stbSQL.AppendLine("      ,No_TipoTransacao")
        stbSQL.AppendLine("      ,No_Transacao")
        stbSQL.AppendLine("      ,Qt_Parcelas)")
        stbSQL.AppendLine("FROM   TEF")
        stbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbSQL.AppendLine("       And Ds_TipoOperacao = @Ds_TipoOperacao")
        stbSQL.AppendLine("       And No_Identificacao = @No_Identificacao")

        Return stbSQL.ToString()

    End Function

End Class

''' <summary>
''' Shared-only builders for the TEFHouse table, keyed by Cd_TefHouse. This class has no checksum
''' maintenance statements of the kind TEF has.
''' </summary>
Friend Class TEFHouseDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim stbSQL As New StringBuilder

        Return stbSQL.ToString()

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal NmTefHouse As String = "", Optional ByVal CdTefHouse As Integer = 0) As String

        Dim stbSQL As New StringBuilder
        Dim WhereJaFoiInserido As Boolean

        stbSQL.AppendLine("SELECT ")
        stbSQL.AppendLine("       TEFHouse.Nm_TefHouse,")
        stbSQL.AppendLine("       TEFHouse.Cd_TefHouse,")
        stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stbSQL.AppendLine("FROM   TEFHouse")

        ' Whitespace-only text adds no filter, while Nothing raises a NullReferenceException at
        ' Trim. When a name filter is added, the caller supplies upper-case text with any %
        ' wildcards, because Upper is applied only to the column.
        If NmTefHouse.Trim <> "" Then
            If Not WhereJaFoiInserido Then
                stbSQL.AppendLine("WHERE    ")
                WhereJaFoiInserido = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("Upper(TEFHouse.Nm_TefHouse) Like @NmTefHouse")
        End If
        If CdTefHouse <> 0 Then
            If Not WhereJaFoiInserido Then
                stbSQL.AppendLine("WHERE    ")
                WhereJaFoiInserido = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("TEFHouse.Cd_TefHouse=@CdTefHouse")
        End If

        Return stbSQL.ToString()

    End Function

    ''' <summary>
    ''' Filters only by code and only when it is non-zero; a zero code returns the whole table. The
    ''' ByRef argument is only read, never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdTefHouse As Integer) As String

        Dim stbSQL As New StringBuilder
        Dim WhereJaFoiInserido As Boolean

        stbSQL.AppendLine("SELECT ")
        stbSQL.AppendLine("       TEFHouse.Nm_TefHouse,")
        stbSQL.AppendLine("       TEFHouse.Cd_TefHouse,")
        stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stbSQL.AppendLine("FROM   TEFHouse")

        If CdTefHouse <> 0 Then
            If Not WhereJaFoiInserido Then
                stbSQL.AppendLine("WHERE    ")
                WhereJaFoiInserido = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("TEFHouse.Cd_TefHouse=@CdTefHouse")
        End If

        Return stbSQL.ToString()

    End Function

    ''' <summary>
    ''' Same filter as _obterSQLSelect, but without the checksum column, for callers that only test
    ''' whether a matching row exists.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdTefHouse As Integer) As String

        Dim stbSQL As New StringBuilder
        Dim WhereJaFoiInserido As Boolean

        stbSQL.AppendLine("SELECT ")
        stbSQL.AppendLine("       TEFHouse.Nm_TefHouse,")
        stbSQL.AppendLine("       TEFHouse.Cd_TefHouse")
        stbSQL.AppendLine("FROM   TEFHouse")

        If CdTefHouse <> 0 Then
            If Not WhereJaFoiInserido Then
                stbSQL.AppendLine("WHERE    ")
                WhereJaFoiInserido = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("TEFHouse.Cd_TefHouse=@CdTefHouse")
        End If

        Return stbSQL.ToString()

    End Function

    ''' <summary>
    ''' Returns only the row-wide BINARY_CHECKSUM(*). It matches the No_CheckSum column of the other
    ''' selects, so a value read earlier can be compared with the current one.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdTefHouse As Integer) As String

        Dim stbSQL As New StringBuilder
        Dim WhereJaFoiInserido As Boolean

        stbSQL.AppendLine("SELECT ")
        stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stbSQL.AppendLine("FROM   TEFHouse")

        If CdTefHouse <> 0 Then
            If Not WhereJaFoiInserido Then
                stbSQL.AppendLine("WHERE    ")
                WhereJaFoiInserido = True
            Else
                stbSQL.AppendLine("         And ")
            End If
            stbSQL.AppendLine("TEFHouse.Cd_TefHouse=@CdTefHouse")
        End If

        Return stbSQL.ToString()

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim stbSQL As New StringBuilder

        stbSQL.AppendLine("INSERT INTO TEFHouse")
        stbSQL.AppendLine("           (Nm_TefHouse")
        stbSQL.AppendLine("           ,Cd_TefHouse)")
        stbSQL.AppendLine("VALUES")
        stbSQL.AppendLine("           (@Nm_TefHouse")
        stbSQL.AppendLine("           ,@Cd_TefHouse)")

        Return stbSQL.ToString()

    End Function

    ''' <summary>
    ''' Only the name can change; Cd_TefHouse identifies the row and is not in SET.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim stbSQL As New StringBuilder

        stbSQL.AppendLine("Update TEFHouse")
        stbSQL.AppendLine("SET    Nm_TefHouse = @Nm_TefHouse")
        stbSQL.AppendLine("WHERE  Cd_TefHouse = @Cd_TefHouse")

        Return stbSQL.ToString()

    End Function

    ''' <summary>
    ''' Deletes by exact code, so every row with that Cd_TefHouse is removed.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim stbSQL As New StringBuilder

        stbSQL.AppendLine("DELETE ")
        stbSQL.AppendLine("FROM   TEFHouse")
        stbSQL.AppendLine("WHERE  Cd_TefHouse = @Cd_TefHouse")

        Return stbSQL.ToString()

    End Function

End Class
