' Builds parameterized SQL Server command texts for the TipoCartao table as plain strings. Nothing
' here opens a connection or binds values, so the caller must supply every @ parameter a text
' names. The selects write their key filter only when the key is not 0, while insert, update and
' delete always address one row through @Cd_TipoCartao. Two pairs of statements keep integrity
' values: one stores and later re-checks a per-row BINARY_CHECKSUM in No_CheckSumPAF, and the
' other stores and re-checks the row count in CheckSumTabela. Each check reads 0 only while the
' two texts of its pair stay in step.
Imports System.Text

''' <summary>
''' Builds the SQL texts for the TipoCartao table: listing, read, existence and checksum queries,
''' plus insert, update and delete.
''' </summary>
Friend Class TipoCartaoDALSQL
#Region "Constantes"

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim CSQLSelect As New StringBuilder

        Return CSQLSelect.ToString
    End Function

    ''' <summary>
    ''' Both filters are optional and are combined with And when both are given. With 0 and an empty
    ''' name, every card type is returned.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdTipoCartao As Int32 = 0, Optional NmTipoCartao As String = "") As String

        Dim CSQLSelect As New StringBuilder

        CSQLSelect.AppendLine("SELECT ")
        CSQLSelect.AppendLine("       TipoCartao.Cd_TipoCartao,")
        CSQLSelect.AppendLine("       TipoCartao.Ic_Sincronizado,")
        CSQLSelect.AppendLine("       TipoCartao.Nm_TipoCartao,")
        CSQLSelect.AppendLine("       TipoCartao.No_PessoaImpressaNoCupom,")
        CSQLSelect.AppendLine("       TipoCartao.Qt_PendenciasPermitidas,")
        ' BINARY_CHECKSUM(*) covers every column of TipoCartao, including ones not listed here
        ' such as No_CheckSumPAF, so No_CheckSum changes whenever any column changes. The filter
        ' parameter is @CdTipoCartao, not the @Cd_TipoCartao that the write statements use.
        CSQLSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        CSQLSelect.AppendLine("FROM   TipoCartao")

        'Implementação de Filtros

        Dim CExisteWhere As Boolean

        ' The key filter is always written first, so the name filter after it is the one that
        ' takes the And.
        If CdTipoCartao <> 0 Then
            If CExisteWhere = False Then
                CSQLSelect.AppendLine("WHERE    ")
                CExisteWhere = True
            Else
                CSQLSelect.AppendLine("         And ")
            End If
            CSQLSelect.AppendLine("TipoCartao.Cd_TipoCartao=@CdTipoCartao")
        End If


        ' Under VB string comparison, Nothing also equals String.Empty, so a Nothing name adds no
        ' filter either. The match is exact, with no wildcards. Case sensitivity follows the
        ' column's collation.
        If NmTipoCartao <> String.Empty Then
            If CExisteWhere = False Then
                CSQLSelect.AppendLine("WHERE    ")
                CExisteWhere = True
            Else
                CSQLSelect.AppendLine("         And ")
            End If
            CSQLSelect.AppendLine("TipoCartao.Nm_TipoCartao=@NmTipoCartao")
        End If

        ''Permitir a informação de chave composta sendo vazia o resultado será retornado, no caso de valores inteiros 0, está valor não será persistido 

        Return CSQLSelect.ToString
    End Function

    ''' <summary>
    ''' CdTipoCartao is passed ByRef but only read, to decide whether the key filter is written; the
    ''' column list matches _consultarSQLSelect.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdTipoCartao As Int32) As String

        Dim CSQLSelect As New StringBuilder

        CSQLSelect.AppendLine("SELECT ")
        CSQLSelect.AppendLine("       TipoCartao.Cd_TipoCartao,")
        CSQLSelect.AppendLine("       TipoCartao.Ic_Sincronizado,")
        CSQLSelect.AppendLine("       TipoCartao.Nm_TipoCartao,")
        CSQLSelect.AppendLine("       TipoCartao.No_PessoaImpressaNoCupom,")
        CSQLSelect.AppendLine("       TipoCartao.Qt_PendenciasPermitidas,")
        CSQLSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        CSQLSelect.AppendLine("FROM   TipoCartao")

        'Implementação de Filtros

        Dim CExisteWhere As Boolean

        ' A key of 0 adds no WHERE at all, so the text reads every row rather than one: 0 returns
        ' the whole table, while 7 returns at most the row with key 7.
        If CdTipoCartao <> 0 Then
            If CExisteWhere = False Then
                CSQLSelect.AppendLine("WHERE    ")
                CExisteWhere = True
            Else
                CSQLSelect.AppendLine("         And ")
            End If
            CSQLSelect.AppendLine("TipoCartao.Cd_TipoCartao=@CdTipoCartao")
        End If

        Return CSQLSelect.ToString
    End Function

    ''' <summary>
    ''' Same filter as _obterSQLSelect, but the column list leaves out No_CheckSum, so this query
    ''' computes no BINARY_CHECKSUM.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdTipoCartao As Int32) As String
        Dim CSQLSelect As New StringBuilder

        CSQLSelect.AppendLine("SELECT ")
        CSQLSelect.AppendLine("       TipoCartao.Cd_TipoCartao,")
        CSQLSelect.AppendLine("       TipoCartao.Ic_Sincronizado,")
        CSQLSelect.AppendLine("       TipoCartao.Nm_TipoCartao,")
        CSQLSelect.AppendLine("       TipoCartao.No_PessoaImpressaNoCupom,")
        CSQLSelect.AppendLine("       TipoCartao.Qt_PendenciasPermitidas")
        CSQLSelect.AppendLine("FROM   TipoCartao")

        'Implementação de Filtros

        Dim CExisteWhere As Boolean

        If CdTipoCartao <> 0 Then
            If CExisteWhere = False Then
                CSQLSelect.AppendLine("WHERE    ")
                CExisteWhere = True
            Else
                CSQLSelect.AppendLine("         And ")
            End If
            CSQLSelect.AppendLine("TipoCartao.Cd_TipoCartao=@CdTipoCartao")
        End If

        Return CSQLSelect.ToString
    End Function

    ''' <summary>
    ''' The FROM and the filter must match _obterSQLSelect so the two checksums can be compared.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdTipoCartao As Int32) As String
        Dim CSQLSelect As New StringBuilder

        CSQLSelect.AppendLine("SELECT ")
        CSQLSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        CSQLSelect.AppendLine("FROM   TipoCartao")

        'Implementação de Filtros

        Dim CExisteWhere As Boolean

        ' With key 0 there is no filter, so this yields one checksum per row of the table instead
        ' of a single value.
        If CdTipoCartao <> 0 Then
            If CExisteWhere = False Then
                CSQLSelect.AppendLine("WHERE    ")
                CExisteWhere = True
            Else
                CSQLSelect.AppendLine("         And ")
            End If
            CSQLSelect.AppendLine("TipoCartao.Cd_TipoCartao=@CdTipoCartao")
        End If

        Return CSQLSelect.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim CSQLInsert As New StringBuilder

        ' The key is in the column list, so the caller supplies Cd_TipoCartao rather than the
        ' database generating it. No_CheckSumPAF is not written here; within this class only
        ' _selectUpDateCheckSumDeRegistroPAFSQL sets it.
        CSQLInsert.AppendLine("INSERT INTO TipoCartao")
        CSQLInsert.AppendLine("           (Cd_TipoCartao")
        CSQLInsert.AppendLine("           ,Ic_Sincronizado")
        CSQLInsert.AppendLine("           ,Nm_TipoCartao")
        CSQLInsert.AppendLine("           ,No_PessoaImpressaNoCupom")
        CSQLInsert.AppendLine("           ,Qt_PendenciasPermitidas)")
        CSQLInsert.AppendLine("VALUES")
        CSQLInsert.AppendLine("           (@Cd_TipoCartao")
        CSQLInsert.AppendLine("           ,@Ic_Sincronizado")
        CSQLInsert.AppendLine("           ,@Nm_TipoCartao")
        CSQLInsert.AppendLine("           ,@No_PessoaImpressaNoCupom")
        CSQLInsert.AppendLine("           ,@Qt_PendenciasPermitidas)")

        Return CSQLInsert.ToString

    End Function

    ''' <summary>
    ''' The key is used only in the WHERE clause and is never changed. All four other columns are
    ''' overwritten on every update.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim CSQLUpdate As New StringBuilder

        ' No_CheckSumPAF is left untouched, so until the record-checksum update runs again it
        ' still reflects the values from before this update.
        CSQLUpdate.AppendLine("Update TipoCartao")
        CSQLUpdate.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        CSQLUpdate.AppendLine("      ,Nm_TipoCartao = @Nm_TipoCartao")
        CSQLUpdate.AppendLine("      ,No_PessoaImpressaNoCupom = @No_PessoaImpressaNoCupom")
        CSQLUpdate.AppendLine("      ,Qt_PendenciasPermitidas = @Qt_PendenciasPermitidas")
        CSQLUpdate.AppendLine("WHERE  Cd_TipoCartao = @Cd_TipoCartao")

        Return CSQLUpdate.ToString
    End Function

    Friend Shared Function _consultarSQLDelete() As String
        Dim CSQLDelete As New StringBuilder

        ' Deleting a row changes Count(*), so the count stored by
        ' _selectUpDateCheckSumDeTabelaPAFSQL no longer matches until that update runs again. With
        ' 5 rows stored as 5, one delete makes the table validation return 4 - 5 = -1.
        CSQLDelete.AppendLine("DELETE ")
        CSQLDelete.AppendLine("FROM   TipoCartao")
        CSQLDelete.AppendLine("WHERE  Cd_TipoCartao = @Cd_TipoCartao")

        Return CSQLDelete.ToString
    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim CSQLUpdate As New StringBuilder

        CSQLUpdate.AppendLine("Update TipoCartao")
        ' The leading literal and these four columns, in this order, must stay identical to those
        ' in _selectValidarCheckSumDeRegistroPAFSQL, because BINARY_CHECKSUM depends on both
        ' argument values and argument order. The key column is not among them, so only a change
        ' to these four columns alters the result.
        CSQLUpdate.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        CSQLUpdate.AppendLine("      ,Nm_TipoCartao")
        CSQLUpdate.AppendLine("      ,No_PessoaImpressaNoCupom")
        CSQLUpdate.AppendLine("      ,Qt_PendenciasPermitidas)")
        CSQLUpdate.AppendLine("WHERE  Cd_TipoCartao = @Cd_TipoCartao")

        Return CSQLUpdate.ToString
    End Function

    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim CSQLSelect As New StringBuilder

        CSQLSelect.AppendLine("UPDATE CheckSumTabela")
        ' The stored value is a row count, not a checksum of content, so it reflects inserted or
        ' deleted rows but not edited ones. If no CheckSumTabela row named 'TipoCartao' exists,
        ' the statement updates nothing.
        CSQLSelect.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TipoCartao)")
        CSQLSelect.AppendLine("WHERE  Nm_Tabela = 'TipoCartao'")

        Return CSQLSelect.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim CSQLSelect As New StringBuilder

        ' Returns the live count minus the stored count, which is 0 when they agree. If the
        ' CheckSumTabela row is missing, the subquery yields NULL and so does the difference.
        CSQLSelect.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        CSQLSelect.AppendLine("                             FROM   CheckSumTabela")
        CSQLSelect.AppendLine("                            WHERE  Nm_Tabela = 'TipoCartao') As Qt_DiferencaCheckSum")
        CSQLSelect.AppendLine("FROM   TipoCartao")

        Return CSQLSelect.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim CSQLSelect As New StringBuilder

        ' Recomputes the checksum with the same arguments as the stored one and subtracts the two,
        ' so 0 means the four columns still hold what was last stamped. A key with no row returns
        ' no row, and a NULL No_ChecksumPAF gives NULL.
        CSQLSelect.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        CSQLSelect.AppendLine("      ,Nm_TipoCartao")
        CSQLSelect.AppendLine("      ,No_PessoaImpressaNoCupom")
        CSQLSelect.AppendLine("      ,Qt_PendenciasPermitidas)")
        CSQLSelect.AppendLine("FROM   TipoCartao")
        CSQLSelect.AppendLine("WHERE  Cd_TipoCartao = @Cd_TipoCartao")

        Return CSQLSelect.ToString
    End Function

#End Region

End Class
