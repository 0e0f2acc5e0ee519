' Builds the SQL text used to read, check, insert, update and delete rows of the BD table, plus an
' unfiltered read of ImpostoIBPT. Each Shared function starts a fresh StringBuilder and returns a
' string with named parameters such as @IdBD, so the caller must bind every parameter the text
' mentions before running it. The select builders add a WHERE clause only for filters given a
' non-default value, and join several of them with And through a local Where flag. The three BD
' reads that join Cliente compute BINARY_CHECKSUM(*) over the same FROM, so one row's checksum
' from any of them can be compared with another.
Imports System.Text

Partial Friend Class BDDALSQL

#Region " _consultarSQLSelect "


    ''' <summary>
    ''' Returns one value, the highest IdBD plus one. IsNull turns the NULL that Max gives on an
    ''' empty table into 0, so the first value is 1, and with a top IdBD of 41 it returns 42.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("Select  IsNull(Max(IdBD),0) + 1")
        SQL.AppendLine("FROM    BD")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Monta SQL de consulta
    ''' </summary>
    ''' <param name="IdBD">Valor utilizado como filtro</param>
    ''' <param name="IdCliente">Valor utilizado como filtro</param>
    ''' <param name="NmFantasiaCliente">Valor utilizado como filtro</param>
    ''' <remarks></remarks>
    Friend 	Shared Function _consultarSQLSelect(Optional ByVal IdBD As Integer = 0, Optional ByVal IdCliente As Integer = 0, Optional ByVal NmFantasiaCliente As String = "") As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BD.IdBD,")
        SQL.AppendLine("       BD.DsConexao,")
        SQL.AppendLine("       BD.DsFormatoData,")
        SQL.AppendLine("       BD.IdCliente,")
        SQL.AppendLine("       BD.NmBD,")
        SQL.AppendLine("       BD.NmEstanciaBD,")
        SQL.AppendLine("       BD.NmFantasiaCliente,")
        SQL.AppendLine("       BD.NoTipoBD,")
        SQL.AppendLine("       BD.NoPorta,")
        SQL.AppendLine("       BD.NoLocalidadeBD,")
        SQL.AppendLine("       Cliente.NmApelido,")
        SQL.AppendLine("       Cliente.CdCnpjOucCpf,")
        ' BINARY_CHECKSUM(*) covers every column of both BD and Cliente in this FROM, so a change
        ' to the linked client row also changes No_CheckSum. The values stay comparable with
        ' _obterNoCheckSumSQLSelect only while both use the same joins.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   BD With (NoLock)")
        ' The inner join drops any BD row whose IdCliente has no matching Cliente row.
        SQL.AppendLine("       INNER JOIN Cliente  With (NoLock) On Cliente.IdCliente = BD.IdCliente ")


        ' Where starts False, so the first active filter writes WHERE and each later one writes
        ' And. With IdBD 5 and IdCliente 3 the tail reads WHERE BD.IdBD=@IdBD And
        ' BD.IdCliente=@IdCliente, and with all defaults no WHERE is written and every joined row
        ' is returned.
        Dim Where As Boolean

        ' Zero means no filter, so an IdBD of 0 cannot be searched for; the same holds for
        ' IdCliente below.
        If IdBD <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("BD.IdBD=@IdBD")
        End If
        If IdCliente <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("BD.IdCliente=@IdCliente")
        End If
        ' Trim makes a blank or whitespace-only name count as absent. The argument must not be
        ' Nothing, since calling Trim on Nothing throws.
        If NmFantasiaCliente.Trim <> "" Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' Only the column is upper-cased, so the match ignores case only when the caller binds
            ' an upper-case pattern. Any % or _ wildcards must be in the bound value itself.
            SQL.AppendLine("Upper(BD.NmFantasiaCliente) Like @NmFantasiaCliente")
        End If

        _consultarSQLSelect = SQL.ToString()

    End Function

#End Region

#Region " _obterSQLSelect "

    ''' <summary>
    ''' Monta SQL de consulta
    ''' </summary>
    ''' <param name="IdBD">Valor do campo IdBD</param>
    ''' <remarks></remarks>
    Friend 	Shared Function _obterSQLSelect(ByRef IdBD As Integer) As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BD.IdBD,")
        SQL.AppendLine("       BD.DsConexao,")
        SQL.AppendLine("       BD.DsFormatoData,")
        SQL.AppendLine("       BD.IdCliente,")
        SQL.AppendLine("       BD.NmBD,")
        SQL.AppendLine("       BD.NmEstanciaBD,")
        SQL.AppendLine("       BD.NmFantasiaCliente,")
        SQL.AppendLine("       BD.NoTipoBD,")
        SQL.AppendLine("       BD.NoPorta,")
        SQL.AppendLine("       BD.NoLocalidadeBD,")
        SQL.AppendLine("       Cliente.NmApelido,")
        SQL.AppendLine("       Cliente.CdCnpjOucCpf,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   BD With (NoLock)")
        SQL.AppendLine("       INNER JOIN Cliente With (NoLock) On Cliente.IdCliente = BD.IdCliente ")

        Dim Where As Boolean

        If IdBD <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("BD.IdBD=@IdBD")
        End If

        _obterSQLSelect = SQL.ToString()

    End Function

#End Region

#Region " _existeSQLSelect "

    ''' <summary>
    ''' Monta SQL de consulta
    ''' </summary>
    ''' <param name="IdBD">Valor do campo IdBD</param>
    ''' <remarks></remarks>
    Friend 	Shared Function _existeSQLSelect(ByRef IdBD As Integer) As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BD.IdBD,")
        SQL.AppendLine("       BD.DsConexao,")
        SQL.AppendLine("       BD.DsFormatoData,")
        SQL.AppendLine("       BD.IdCliente,")
        SQL.AppendLine("       BD.NmBD,")
        SQL.AppendLine("       BD.NmEstanciaBD,")
        SQL.AppendLine("       BD.NmFantasiaCliente,")
        SQL.AppendLine("       BD.NoTipoBD,")
        SQL.AppendLine("       BD.NoPorta,")
        SQL.AppendLine("       BD.NoLocalidadeBD")
        SQL.AppendLine("FROM   BD  With (NoLock)")

        Dim Where As Boolean

        If IdBD <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("BD.IdBD=@IdBD")
        End If

        _existeSQLSelect = SQL.ToString()

    End Function

#End Region

#Region " _obterNoCheckSumSQLSelect "

    ''' <summary>
    ''' Monta SQL de consulta
    ''' </summary>
    ''' <param name="IdBD">Valor do campo IdBD</param>
    ''' <remarks></remarks>
    Friend 	Shared Function _obterNoCheckSumSQLSelect(ByRef IdBD As Integer) As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   BD  With (NoLock)")
        SQL.AppendLine("       INNER JOIN Cliente With (NoLock) On Cliente.IdCliente = BD.IdCliente ")

        Dim Where As Boolean

        If IdBD <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("BD.IdBD=@IdBD")
        End If

        _obterNoCheckSumSQLSelect = SQL.ToString()

    End Function

#End Region

#Region " _consultarSQLInsert "

    ''' <summary>
    ''' Monta SQL de insert
    ''' </summary>
    ''' <remarks></remarks>
    Friend 	Shared Function _consultarSQLInsert() As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("INSERT INTO BD")
        SQL.AppendLine("           (IdBD")
        SQL.AppendLine("           ,DsConexao")
        SQL.AppendLine("           ,DsFormatoData")
        SQL.AppendLine("           ,IdCliente")
        SQL.AppendLine("           ,NmBD")
        SQL.AppendLine("           ,NmEstanciaBD")
        SQL.AppendLine("           ,NmFantasiaCliente")
        SQL.AppendLine("           ,NoTipoBD")
        SQL.AppendLine("           ,NoPorta")
        SQL.AppendLine("           ,NoLocalidadeBD)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@IdBD")
        SQL.AppendLine("           ,@DsConexao")
        SQL.AppendLine("           ,@DsFormatoData")
        SQL.AppendLine("           ,@IdCliente")
        SQL.AppendLine("           ,@NmBD")
        SQL.AppendLine("           ,@NmEstanciaBD")
        SQL.AppendLine("           ,@NmFantasiaCliente")
        SQL.AppendLine("           ,@NoTipoBD")
        SQL.AppendLine("           ,@NoPorta")
        SQL.AppendLine("           ,@NoLocalidadeBD)")

        _consultarSQLInsert = SQL.ToString()

    End Function

#End Region

#Region " _consultarSQLUpdate "

    ''' <summary>
    ''' Monta SQL de update
    ''' </summary>
    ''' <remarks></remarks>
    Friend 	Shared Function _consultarSQLUpdate() As String

        Dim SQL As StringBuilder = New StringBuilder

        ' IdBD appears only in the WHERE, so the key is never rewritten. An IdBD that matches no
        ' row updates nothing.
        SQL.AppendLine("Update BD")
        SQL.AppendLine("SET    DsConexao = @DsConexao")
        SQL.AppendLine("      ,DsFormatoData = @DsFormatoData")
        SQL.AppendLine("      ,IdCliente = @IdCliente")
        SQL.AppendLine("      ,NmBD = @NmBD")
        SQL.AppendLine("      ,NmEstanciaBD = @NmEstanciaBD")
        SQL.AppendLine("      ,NmFantasiaCliente = @NmFantasiaCliente")
        SQL.AppendLine("      ,NoTipoBD = @NoTipoBD")
        SQL.AppendLine("      ,NoPorta = @NoPorta")
        SQL.AppendLine("      ,NoLocalidadeBD = @NoLocalidadeBD")
        SQL.AppendLine("WHERE  IdBD = @IdBD")

        _consultarSQLUpdate = SQL.ToString()

    End Function

#End Region

#Region " _consultarSQLDelete "

    ''' <summary>
    ''' Monta SQL de delete
    ''' </summary>
    ''' <remarks></remarks>
    Friend 	Shared Function _consultarSQLDelete() As String

        Dim SQL As StringBuilder = New StringBuilder

        ' Removes the rows whose IdBD equals @IdBD; an unmatched value deletes nothing.
        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   BD")
        SQL.AppendLine("WHERE  IdBD = @IdBD")

        _consultarSQLDelete = SQL.ToString()

    End Function

#End Region

#Region " _consultarImpostoIBPTSQL "

    ''' <summary>
    ''' Monta SQL de consulta
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function _consultarImpostoIBPTSQL() As String

        ' Reads the whole ImpostoIBPT table with no filter and no parameters, so the command needs
        ' nothing bound. The final empty AppendLine only adds a line break.
        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("SELECT codigo")
        SQL.AppendLine("      ,ex")
        SQL.AppendLine("      ,tipo")
        SQL.AppendLine("      ,nacionalfederal")
        SQL.AppendLine("      ,importadosfederal")
        SQL.AppendLine("      ,estadual")
        SQL.AppendLine("      ,municipal")
        SQL.AppendLine("      ,vigenciainicio")
        SQL.AppendLine("      ,vigenciafim")
        SQL.AppendLine("FROM  ImpostoIBPT")
        SQL.AppendLine("")

        _consultarImpostoIBPTSQL = SQL.ToString()

    End Function

#End Region


End Class
