' Builds SQL text for reading, inserting, updating and deleting rows of the LayoutCheque table,
' which is keyed by Cd_Banco. It also builds the statements that store and check checksums, both
' for single rows and for the table as a whole. Every method is Shared and only returns a string:
' the caller runs it and must bind the named parameters it contains. The select builders use
' @CdBanco, while the insert, update, delete and checksum statements use @Cd_Banco. The select
' variants share one column list and one optional bank filter, and differ only in whether they
' return the layout columns, the row checksum, or both. In the checksum pairs, a write statement
' records a value after a change, and its matching validation statement returns the difference
' between the stored value and the one it recomputes, so zero means they still agree.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
''' <summary>
''' Holds no fields or instance state, and every member is Shared, so callers use the class name
''' directly and concurrent calls cannot interfere with each other.
''' </summary>
Friend Class LayoutChequeDALSQL

#Region " Metodos "

#Region "Consultar"

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim instrucaoSelect As New System.Text.StringBuilder()


        Return instrucaoSelect.ToString()

    End Function

    Friend Shared Function _consultarSQLSelect(Optional CdBanco As Int32 = 0) As String

        Dim instrucaoSelect As New System.Text.StringBuilder()
        ' blnWhere is a fresh local that starts False on each call, so it only tracks whether a
        ' WHERE keyword has already been written within this one call.
        Dim blnWhere As Boolean

        instrucaoSelect.AppendLine("SELECT ")
        instrucaoSelect.AppendLine("       LayoutCheque.Cd_Banco,")
        instrucaoSelect.AppendLine("       LayoutCheque.Ic_Sincronizado,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_CaracteresExtenso1,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_CaracteresExtenso2,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_CaracteresFavorecido,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_CaracteresValor,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaAno,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaDiaMes,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaExtenso1,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaExtenso2,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaExtensoMes,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaFavorecido,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaIdentificacaoChequeEmitido,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaLocalidade,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaObservacao,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaValor,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaTopoData,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaTopoExtenso1,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaTopoExtenso2,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaTopoFavorecido,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaTopoIdentificacaoChequeEmitido,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaTopoObservacao,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaTopoValor,")
        ' BINARY_CHECKSUM(*) is computed over all columns of the row, including any not listed in
        ' this select, and is returned under the alias No_CheckSum. This lets a caller compare it
        ' later with the result of _obterNoCheckSumSQLSelect to see whether the row changed in the
        ' meantime.
        instrucaoSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        instrucaoSelect.AppendLine("FROM   LayoutCheque")

        ' Zero is treated as "no bank filter", so a bank whose code is really 0 cannot be selected
        ' on its own through this method. Passing 0 returns that row together with all the others.
        If CdBanco <> 0 Then
            ' With only this single optional condition, blnWhere is still False at this point, so
            ' the filter always opens with WHERE. The And branch is never taken in the current
            ' code.
            If Not blnWhere Then
                instrucaoSelect.AppendLine("WHERE    ")
                blnWhere = True
            Else
                instrucaoSelect.AppendLine("         And ")
            End If
            ' The parameter name here is @CdBanco, without an underscore, unlike @Cd_Banco in the
            ' insert, update and delete statements. The command that runs this text must bind
            ' exactly this name.
            instrucaoSelect.AppendLine("LayoutCheque.Cd_Banco=@CdBanco")
        End If

        Return instrucaoSelect.ToString()

    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect: the layout columns plus No_CheckSum, filtered
    ''' by bank unless CdBanco is 0. CdBanco is passed ByRef but is only read, so the caller's
    ''' variable is left unchanged.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdBanco As Int32) As String

        Dim instrucaoSelect As New System.Text.StringBuilder()
        Dim blnWhere As Boolean

        instrucaoSelect.AppendLine("SELECT ")
        instrucaoSelect.AppendLine("       LayoutCheque.Cd_Banco,")
        instrucaoSelect.AppendLine("       LayoutCheque.Ic_Sincronizado,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_CaracteresExtenso1,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_CaracteresExtenso2,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_CaracteresFavorecido,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_CaracteresValor,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaAno,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaDiaMes,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaExtenso1,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaExtenso2,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaExtensoMes,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaFavorecido,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaIdentificacaoChequeEmitido,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaLocalidade,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaObservacao,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaValor,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaTopoData,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaTopoExtenso1,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaTopoExtenso2,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaTopoFavorecido,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaTopoIdentificacaoChequeEmitido,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaTopoObservacao,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaTopoValor,")
        instrucaoSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        instrucaoSelect.AppendLine("FROM   LayoutCheque")

        ' As in the other selects, a CdBanco of 0 drops the filter. For example, 0 yields every
        ' layout row, while 341 yields only the row whose Cd_Banco is 341, bound through @CdBanco.
        If CdBanco <> 0 Then
            If Not blnWhere Then
                instrucaoSelect.AppendLine("WHERE    ")
                blnWhere = True
            Else
                instrucaoSelect.AppendLine("         And ")
            End If
            instrucaoSelect.AppendLine("LayoutCheque.Cd_Banco=@CdBanco")
        End If

        Return instrucaoSelect.ToString()
    End Function

    ''' <summary>
    ''' Returns the layout columns without the BINARY_CHECKSUM column. Whether a layout exists is
    ''' decided by the caller from whether any row comes back. With CdBanco at 0 the query matches
    ''' any row in the table, so a non-empty table always counts as "existing".
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdBanco As Int32) As String

        Dim instrucaoSelect As New System.Text.StringBuilder()
        Dim blnWhere As Boolean

        instrucaoSelect.AppendLine("SELECT ")
        instrucaoSelect.AppendLine("       LayoutCheque.Cd_Banco,")
        instrucaoSelect.AppendLine("       LayoutCheque.Ic_Sincronizado,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_CaracteresExtenso1,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_CaracteresExtenso2,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_CaracteresFavorecido,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_CaracteresValor,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaAno,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaDiaMes,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaExtenso1,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaExtenso2,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaExtensoMes,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaFavorecido,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaIdentificacaoChequeEmitido,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaLocalidade,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaObservacao,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaEsquerdaValor,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaTopoData,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaTopoExtenso1,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaTopoExtenso2,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaTopoFavorecido,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaTopoIdentificacaoChequeEmitido,")
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaTopoObservacao,")
        ' Unlike the other two full selects, this column list ends here with no trailing comma,
        ' because no checksum column follows it.
        instrucaoSelect.AppendLine("       LayoutCheque.Qt_DistanciaTopoValor")
        instrucaoSelect.AppendLine("FROM   LayoutCheque")

        If CdBanco <> 0 Then
            If Not blnWhere Then
                instrucaoSelect.AppendLine("WHERE    ")
                blnWhere = True
            Else
                instrucaoSelect.AppendLine("         And ")
            End If
            instrucaoSelect.AppendLine("LayoutCheque.Cd_Banco=@CdBanco")
        End If

        Return instrucaoSelect.ToString()
    End Function

    ''' <summary>
    ''' Returns only the BINARY_CHECKSUM of each matching row as No_CheckSum. This is a cheap way to
    ''' tell whether a row changed, by comparing the result with the No_CheckSum read earlier
    ''' through _consultarSQLSelect or _obterSQLSelect. Two equal values usually mean no change,
    ''' although BINARY_CHECKSUM can produce the same value for different data. If CdBanco is 0, one
    ''' checksum is returned per row of the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdBanco As Int32) As String
        Dim instrucaoSelect As New System.Text.StringBuilder()
        Dim blnWhere As Boolean

        instrucaoSelect.AppendLine("SELECT ")
        instrucaoSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        instrucaoSelect.AppendLine("FROM   LayoutCheque")

        If CdBanco <> 0 Then
            If Not blnWhere Then
                instrucaoSelect.AppendLine("WHERE    ")
                blnWhere = True
            Else
                instrucaoSelect.AppendLine("         And ")
            End If
            instrucaoSelect.AppendLine("LayoutCheque.Cd_Banco=@CdBanco")
        End If

        Return instrucaoSelect.ToString()
    End Function

#End Region

#Region "Inserir"


    Friend Shared Function _consultarSQLInsert() As String
        Dim instrucaoInsert As New System.Text.StringBuilder()

        instrucaoInsert.AppendLine("INSERT INTO LayoutCheque")
        instrucaoInsert.AppendLine("           (Cd_Banco")
        instrucaoInsert.AppendLine("           ,Ic_Sincronizado")
        instrucaoInsert.AppendLine("           ,Qt_CaracteresExtenso1")
        instrucaoInsert.AppendLine("           ,Qt_CaracteresExtenso2")
        instrucaoInsert.AppendLine("           ,Qt_CaracteresFavorecido")
        instrucaoInsert.AppendLine("           ,Qt_CaracteresValor")
        instrucaoInsert.AppendLine("           ,Qt_DistanciaEsquerdaAno")
        instrucaoInsert.AppendLine("           ,Qt_DistanciaEsquerdaDiaMes")
        instrucaoInsert.AppendLine("           ,Qt_DistanciaEsquerdaExtenso1")
        instrucaoInsert.AppendLine("           ,Qt_DistanciaEsquerdaExtenso2")
        instrucaoInsert.AppendLine("           ,Qt_DistanciaEsquerdaExtensoMes")
        instrucaoInsert.AppendLine("           ,Qt_DistanciaEsquerdaFavorecido")
        instrucaoInsert.AppendLine("           ,Qt_DistanciaEsquerdaIdentificacaoChequeEmitido")
        instrucaoInsert.AppendLine("           ,Qt_DistanciaEsquerdaLocalidade")
        instrucaoInsert.AppendLine("           ,Qt_DistanciaEsquerdaObservacao")
        instrucaoInsert.AppendLine("           ,Qt_DistanciaEsquerdaValor")
        instrucaoInsert.AppendLine("           ,Qt_DistanciaTopoData")
        instrucaoInsert.AppendLine("           ,Qt_DistanciaTopoExtenso1")
        instrucaoInsert.AppendLine("           ,Qt_DistanciaTopoExtenso2")
        instrucaoInsert.AppendLine("           ,Qt_DistanciaTopoFavorecido")
        instrucaoInsert.AppendLine("           ,Qt_DistanciaTopoIdentificacaoChequeEmitido")
        instrucaoInsert.AppendLine("           ,Qt_DistanciaTopoObservacao")
        instrucaoInsert.AppendLine("           ,Qt_DistanciaTopoValor)")

        ' The VALUES list must keep the same order and length as the column list above, because
        ' SQL pairs them by position and not by name.
        instrucaoInsert.AppendLine("VALUES")
        instrucaoInsert.AppendLine("           (@Cd_Banco")
        instrucaoInsert.AppendLine("           ,@Ic_Sincronizado")
        instrucaoInsert.AppendLine("           ,@Qt_CaracteresExtenso1")
        instrucaoInsert.AppendLine("           ,@Qt_CaracteresExtenso2")
        instrucaoInsert.AppendLine("           ,@Qt_CaracteresFavorecido")
        instrucaoInsert.AppendLine("           ,@Qt_CaracteresValor")
        instrucaoInsert.AppendLine("           ,@Qt_DistanciaEsquerdaAno")
        instrucaoInsert.AppendLine("           ,@Qt_DistanciaEsquerdaDiaMes")
        instrucaoInsert.AppendLine("           ,@Qt_DistanciaEsquerdaExtenso1")
        instrucaoInsert.AppendLine("           ,@Qt_DistanciaEsquerdaExtenso2")
        instrucaoInsert.AppendLine("           ,@Qt_DistanciaEsquerdaExtensoMes")
        instrucaoInsert.AppendLine("           ,@Qt_DistanciaEsquerdaFavorecido")
        instrucaoInsert.AppendLine("           ,@Qt_DistanciaEsquerdaIdentificacaoChequeEmitido")
        instrucaoInsert.AppendLine("           ,@Qt_DistanciaEsquerdaLocalidade")
        instrucaoInsert.AppendLine("           ,@Qt_DistanciaEsquerdaObservacao")
        instrucaoInsert.AppendLine("           ,@Qt_DistanciaEsquerdaValor")
        instrucaoInsert.AppendLine("           ,@Qt_DistanciaTopoData")
        instrucaoInsert.AppendLine("           ,@Qt_DistanciaTopoExtenso1")
        instrucaoInsert.AppendLine("           ,@Qt_DistanciaTopoExtenso2")
        instrucaoInsert.AppendLine("           ,@Qt_DistanciaTopoFavorecido")
        instrucaoInsert.AppendLine("           ,@Qt_DistanciaTopoIdentificacaoChequeEmitido")
        instrucaoInsert.AppendLine("           ,@Qt_DistanciaTopoObservacao")
        instrucaoInsert.AppendLine("           ,@Qt_DistanciaTopoValor)")

        Return instrucaoInsert.ToString()
    End Function

#End Region

#Region "Alterar"

    Friend Shared Function _consultarSQLUpdate() As String
        Dim instrucaoUpdate As New System.Text.StringBuilder()

        ' The column values set here feed the row checksum read by
        ' _selectValidarCheckSumDeRegistroPAFSQL. Any update therefore leaves the stored
        ' No_CheckSumPAF out of step until the row checksum statement is run again for the same
        ' bank.
        instrucaoUpdate.AppendLine("Update LayoutCheque")
        instrucaoUpdate.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        instrucaoUpdate.AppendLine("      ,Qt_CaracteresExtenso1 = @Qt_CaracteresExtenso1")
        instrucaoUpdate.AppendLine("      ,Qt_CaracteresExtenso2 = @Qt_CaracteresExtenso2")
        instrucaoUpdate.AppendLine("      ,Qt_CaracteresFavorecido = @Qt_CaracteresFavorecido")
        instrucaoUpdate.AppendLine("      ,Qt_CaracteresValor = @Qt_CaracteresValor")
        instrucaoUpdate.AppendLine("      ,Qt_DistanciaEsquerdaAno = @Qt_DistanciaEsquerdaAno")
        instrucaoUpdate.AppendLine("      ,Qt_DistanciaEsquerdaDiaMes = @Qt_DistanciaEsquerdaDiaMes")
        instrucaoUpdate.AppendLine("      ,Qt_DistanciaEsquerdaExtenso1 = @Qt_DistanciaEsquerdaExtenso1")
        instrucaoUpdate.AppendLine("      ,Qt_DistanciaEsquerdaExtenso2 = @Qt_DistanciaEsquerdaExtenso2")
        instrucaoUpdate.AppendLine("      ,Qt_DistanciaEsquerdaExtensoMes = @Qt_DistanciaEsquerdaExtensoMes")
        instrucaoUpdate.AppendLine("      ,Qt_DistanciaEsquerdaFavorecido = @Qt_DistanciaEsquerdaFavorecido")
        instrucaoUpdate.AppendLine("      ,Qt_DistanciaEsquerdaIdentificacaoChequeEmitido = @Qt_DistanciaEsquerdaIdentificacaoChequeEmitido")
        instrucaoUpdate.AppendLine("      ,Qt_DistanciaEsquerdaLocalidade = @Qt_DistanciaEsquerdaLocalidade")
        instrucaoUpdate.AppendLine("      ,Qt_DistanciaEsquerdaObservacao = @Qt_DistanciaEsquerdaObservacao")
        instrucaoUpdate.AppendLine("      ,Qt_DistanciaEsquerdaValor = @Qt_DistanciaEsquerdaValor")
        instrucaoUpdate.AppendLine("      ,Qt_DistanciaTopoData = @Qt_DistanciaTopoData")
        instrucaoUpdate.AppendLine("      ,Qt_DistanciaTopoExtenso1 = @Qt_DistanciaTopoExtenso1")
        instrucaoUpdate.AppendLine("      ,Qt_DistanciaTopoExtenso2 = @Qt_DistanciaTopoExtenso2")
        instrucaoUpdate.AppendLine("      ,Qt_DistanciaTopoFavorecido = @Qt_DistanciaTopoFavorecido")
        instrucaoUpdate.AppendLine("      ,Qt_DistanciaTopoIdentificacaoChequeEmitido = @Qt_DistanciaTopoIdentificacaoChequeEmitido")
        instrucaoUpdate.AppendLine("      ,Qt_DistanciaTopoObservacao = @Qt_DistanciaTopoObservacao")
        instrucaoUpdate.AppendLine("      ,Qt_DistanciaTopoValor = @Qt_DistanciaTopoValor")
        instrucaoUpdate.AppendLine("WHERE  Cd_Banco = @Cd_Banco")

        Return instrucaoUpdate.ToString()

    End Function

#End Region

#Region "Excluir"

    Friend Shared Function _consultarSQLDelete() As String

        Dim instrucaoDelete As New System.Text.StringBuilder()

        instrucaoDelete.AppendLine("DELETE ")
        instrucaoDelete.AppendLine("FROM   LayoutCheque")
        instrucaoDelete.AppendLine("WHERE  Cd_Banco = @Cd_Banco")

        Return instrucaoDelete.ToString()

    End Function

#End Region

#Region " Consultar "

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim instrucaoSelect As New System.Text.StringBuilder()

        instrucaoSelect.AppendLine("Update LayoutCheque")
        instrucaoSelect.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        instrucaoSelect.AppendLine("      ,Qt_CaracteresExtenso1")
        instrucaoSelect.AppendLine("      ,Qt_CaracteresExtenso2")
        instrucaoSelect.AppendLine("      ,Qt_CaracteresFavorecido")
        instrucaoSelect.AppendLine("      ,Qt_CaracteresValor")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaEsquerdaAno")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaEsquerdaDiaMes")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaEsquerdaExtenso1")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaEsquerdaExtenso2")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaEsquerdaExtensoMes")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaEsquerdaFavorecido")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaEsquerdaIdentificacaoChequeEmitido")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaEsquerdaLocalidade")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaEsquerdaObservacao")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaEsquerdaValor")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaTopoData")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaTopoExtenso1")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaTopoExtenso2")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaTopoFavorecido")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaTopoIdentificacaoChequeEmitido")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaTopoObservacao")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaTopoValor")

        ' Limits the update to one bank's row, so the checksums of other rows stay as they were.
        instrucaoSelect.AppendLine("WHERE  Cd_Banco = @Cd_Banco")

        Return instrucaoSelect.ToString()


    End Function

    ''' <summary>
    ''' Stores the current number of LayoutCheque rows in the CheckSumTabela row named
    ''' 'LayoutCheque'. This is a row count, not a hash, so it records how many rows exist and not
    ''' what they contain. If CheckSumTabela has no row with that name, nothing is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim instrucaoSelect As New System.Text.StringBuilder()

        instrucaoSelect.AppendLine("UPDATE CheckSumTabela")
        ' Count(*) never returns NULL, so the IsNull wrapper always passes the count through
        ' unchanged. An empty table stores 0.
        instrucaoSelect.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM LayoutCheque)")
        instrucaoSelect.AppendLine("WHERE  Nm_Tabela = 'LayoutCheque'")

        Return instrucaoSelect.ToString()

    End Function

    ''' <summary>
    ''' Returns one value, Qt_DiferencaCheckSum, equal to the current row count minus the count
    ''' stored by _selectUpDateCheckSumDeTabelaPAFSQL. For example, if 5 was stored and a row was
    ''' inserted without refreshing the count, the result is 6 - 5 = 1, while a delete gives 4 - 5 =
    ''' -1. A result of 0 means the counts agree.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim instrucaoSelect As New System.Text.StringBuilder()

        instrucaoSelect.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        instrucaoSelect.AppendLine("                             FROM   CheckSumTabela")
        ' If CheckSumTabela has no 'LayoutCheque' row, this subquery yields NULL. Subtracting NULL
        ' makes the whole difference NULL instead of a number, so callers reading this column must
        ' allow for DBNull.
        instrucaoSelect.AppendLine("                            WHERE  Nm_Tabela = 'LayoutCheque') As Qt_DiferencaCheckSum")
        instrucaoSelect.AppendLine("FROM   LayoutCheque")

        Return instrucaoSelect.ToString()

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim instrucaoSelect As New System.Text.StringBuilder()

        ' The argument list must stay identical, in both order and content, to the one in
        ' _selectUpDateCheckSumDeRegistroPAFSQL. BINARY_CHECKSUM depends on argument order, so
        ' reordering or adding a column on only one side would make the difference nonzero for
        ' every row.
        instrucaoSelect.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        instrucaoSelect.AppendLine("      ,Qt_CaracteresExtenso1")
        instrucaoSelect.AppendLine("      ,Qt_CaracteresExtenso2")
        instrucaoSelect.AppendLine("      ,Qt_CaracteresFavorecido")
        instrucaoSelect.AppendLine("      ,Qt_CaracteresValor")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaEsquerdaAno")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaEsquerdaDiaMes")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaEsquerdaExtenso1")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaEsquerdaExtenso2")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaEsquerdaExtensoMes")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaEsquerdaFavorecido")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaEsquerdaIdentificacaoChequeEmitido")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaEsquerdaLocalidade")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaEsquerdaObservacao")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaEsquerdaValor")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaTopoData")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaTopoExtenso1")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaTopoExtenso2")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaTopoFavorecido")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaTopoIdentificacaoChequeEmitido")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaTopoObservacao")
        instrucaoSelect.AppendLine("      ,Qt_DistanciaTopoValor)")

        instrucaoSelect.AppendLine("FROM   LayoutCheque")
        ' Returns one row per matching bank, or no rows at all when the bank has no layout. If
        ' No_ChecksumPAF is NULL, the difference is NULL as well.
        instrucaoSelect.AppendLine("WHERE  Cd_Banco = @Cd_Banco")

        Return instrucaoSelect.ToString()


    End Function

#End Region

#End Region

End Class
