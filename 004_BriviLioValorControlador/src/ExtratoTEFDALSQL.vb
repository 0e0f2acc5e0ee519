' Builds T-SQL command text for the ExtratoTEF table and returns it as strings without running
' anything, so the caller executes the text and binds every @-named parameter it contains. The
' select builders share one column list. Variants add or drop a BINARY_CHECKSUM(*) column named
' No_CheckSum, and each adds a filter on @IdExtratoTef only when the id passed in is nonzero. The
' identifier query yields the next id as the current maximum plus one. The insert names
' IdExtratoTef explicitly, so it expects that id to be bound as a parameter. Update and delete
' always filter on @IdExtratoTef, and the last builder joins ParametroTEF and Cliente to list
' statement rows for one provider and tax id after a given id.
Imports System.Text
''' <summary>
''' Every member is Shared and keeps no fields, so calls share no state. Each call builds its text
''' in a new StringBuilder and returns it as a string.
''' </summary>
Friend Class ExtratoTEFDALSQL

#Region "Métodos Privados"

    ''' <summary>
    ''' Returns a one-value query for the next IdExtratoTef. For example, if the highest stored id
    ''' is 41, the query returns 42. On an empty table, Max yields NULL, and IsNull turns it into 0,
    ''' so the first id is 1.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sqlComando As New StringBuilder

        ' IsNull has to wrap Max before the addition, because NULL + 1 is still NULL and the
        ' caller would get no usable number.
        sqlComando.AppendLine("Select  IsNull(Max(IdExtratoTef),0) + 1")
        ' The NoLock hint reads without shared locks, so the maximum can count rows from
        ' transactions that have not committed yet.
        sqlComando.AppendLine("FROM    ExtratoTEF With (NoLock)")

        Return sqlComando.ToString()
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal IdExtratoTef As Integer = 0) As String

        Dim sqlComando As New StringBuilder
        sqlComando.AppendLine("SELECT ")
        sqlComando.AppendLine("       ExtratoTEF.DsAutorizacao,")
        sqlComando.AppendLine("       ExtratoTEF.DsEstadoTransacao,")
        sqlComando.AppendLine("       ExtratoTEF.DsLoja,")
        sqlComando.AppendLine("       ExtratoTEF.DsModoEntrada,")
        sqlComando.AppendLine("       ExtratoTEF.DsNumeroCartao,")
        sqlComando.AppendLine("       ExtratoTEF.DsPDV,")
        sqlComando.AppendLine("       ExtratoTEF.DsTipoCartao,")
        sqlComando.AppendLine("       ExtratoTEF.DsTipoProduto,")
        sqlComando.AppendLine("       ExtratoTEF.DtDocumentoFiscal,")
        sqlComando.AppendLine("       ExtratoTEF.DtTransacao,")
        sqlComando.AppendLine("       ExtratoTEF.IcDuplicado,")
        sqlComando.AppendLine("       ExtratoTEF.IdExtratoTef,")
        sqlComando.AppendLine("       ExtratoTEF.IdTefHouse,")
        sqlComando.AppendLine("       ExtratoTEF.NmBandeira,")
        sqlComando.AppendLine("       ExtratoTEF.NmRede,")
        sqlComando.AppendLine("       ExtratoTEF.NoDocumentoFiscal,")
        sqlComando.AppendLine("       ExtratoTEF.NoEstabelecimento,")
        sqlComando.AppendLine("       ExtratoTEF.NoParcela,")
        sqlComando.AppendLine("       ExtratoTEF.NoTransacaoAdquirente,")
        sqlComando.AppendLine("       ExtratoTEF.NoTransacaoTefHouse,")
        sqlComando.AppendLine("       ExtratoTEF.VlSaque,")
        sqlComando.AppendLine("       ExtratoTEF.VlTransacao,")
        ' BINARY_CHECKSUM(*) is computed over every column of the table row, not just the ones
        ' listed above. It gives the same per-row value that _obterNoCheckSumSQLSelect returns for
        ' that row.
        sqlComando.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlComando.AppendLine("FROM   ExtratoTEF With (NoLock)")

        ' The flag records whether WHERE has already been written. Any condition appended after
        ' this one must therefore go through the And branch, or the text would get a second WHERE.
        Dim _primeiraOpercao As Boolean

        ' Zero is the "no filter" value, so a real row with id 0 can never be selected on its own
        ' through this builder.
        If IdExtratoTef <> 0 Then
            If Not _primeiraOpercao Then
                sqlComando.AppendLine("WHERE    ")
                _primeiraOpercao = True
            Else
                sqlComando.AppendLine("         And ")
            End If
            sqlComando.AppendLine("ExtratoTEF.IdExtratoTef=@IdExtratoTef")
        End If

        Return sqlComando.ToString()
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but the id must be supplied. It is ByRef, yet
    ''' only read, so the caller's variable is left unchanged. Passing 0 still returns the whole
    ''' table.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef IdExtratoTef As Integer) As String

        Dim sqlComando As New StringBuilder
        sqlComando.AppendLine("SELECT ")
        sqlComando.AppendLine("       ExtratoTEF.DsAutorizacao,")
        sqlComando.AppendLine("       ExtratoTEF.DsEstadoTransacao,")
        sqlComando.AppendLine("       ExtratoTEF.DsLoja,")
        sqlComando.AppendLine("       ExtratoTEF.DsModoEntrada,")
        sqlComando.AppendLine("       ExtratoTEF.DsNumeroCartao,")
        sqlComando.AppendLine("       ExtratoTEF.DsPDV,")
        sqlComando.AppendLine("       ExtratoTEF.DsTipoCartao,")
        sqlComando.AppendLine("       ExtratoTEF.DsTipoProduto,")
        sqlComando.AppendLine("       ExtratoTEF.DtDocumentoFiscal,")
        sqlComando.AppendLine("       ExtratoTEF.DtTransacao,")
        sqlComando.AppendLine("       ExtratoTEF.IcDuplicado,")
        sqlComando.AppendLine("       ExtratoTEF.IdExtratoTef,")
        sqlComando.AppendLine("       ExtratoTEF.IdTefHouse,")
        sqlComando.AppendLine("       ExtratoTEF.NmBandeira,")
        sqlComando.AppendLine("       ExtratoTEF.NmRede,")
        sqlComando.AppendLine("       ExtratoTEF.NoDocumentoFiscal,")
        sqlComando.AppendLine("       ExtratoTEF.NoEstabelecimento,")
        sqlComando.AppendLine("       ExtratoTEF.NoParcela,")
        sqlComando.AppendLine("       ExtratoTEF.NoTransacaoAdquirente,")
        sqlComando.AppendLine("       ExtratoTEF.NoTransacaoTefHouse,")
        sqlComando.AppendLine("       ExtratoTEF.VlSaque,")
        sqlComando.AppendLine("       ExtratoTEF.VlTransacao,")
        sqlComando.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlComando.AppendLine("FROM   ExtratoTEF With (NoLock)")

        Dim _primeiraOpercao As Boolean

        If IdExtratoTef <> 0 Then
            If Not _primeiraOpercao Then
                sqlComando.AppendLine("WHERE    ")
                _primeiraOpercao = True
            Else
                sqlComando.AppendLine("         And ")
            End If
            sqlComando.AppendLine("ExtratoTEF.IdExtratoTef=@IdExtratoTef")
        End If

        Return sqlComando.ToString()
    End Function

    ''' <summary>
    ''' Uses the same column list and filter rule as the other selects but leaves out No_CheckSum.
    ''' Code that reads this result by column name must not expect that column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef IdExtratoTef As Integer) As String

        Dim sqlComando As New StringBuilder
        sqlComando.AppendLine("SELECT ")
        sqlComando.AppendLine("       ExtratoTEF.DsAutorizacao,")
        sqlComando.AppendLine("       ExtratoTEF.DsEstadoTransacao,")
        sqlComando.AppendLine("       ExtratoTEF.DsLoja,")
        sqlComando.AppendLine("       ExtratoTEF.DsModoEntrada,")
        sqlComando.AppendLine("       ExtratoTEF.DsNumeroCartao,")
        sqlComando.AppendLine("       ExtratoTEF.DsPDV,")
        sqlComando.AppendLine("       ExtratoTEF.DsTipoCartao,")
        sqlComando.AppendLine("       ExtratoTEF.DsTipoProduto,")
        sqlComando.AppendLine("       ExtratoTEF.DtDocumentoFiscal,")
        sqlComando.AppendLine("       ExtratoTEF.DtTransacao,")
        sqlComando.AppendLine("       ExtratoTEF.IcDuplicado,")
        sqlComando.AppendLine("       ExtratoTEF.IdExtratoTef,")
        sqlComando.AppendLine("       ExtratoTEF.IdTefHouse,")
        sqlComando.AppendLine("       ExtratoTEF.NmBandeira,")
        sqlComando.AppendLine("       ExtratoTEF.NmRede,")
        sqlComando.AppendLine("       ExtratoTEF.NoDocumentoFiscal,")
        sqlComando.AppendLine("       ExtratoTEF.NoEstabelecimento,")
        sqlComando.AppendLine("       ExtratoTEF.NoParcela,")
        sqlComando.AppendLine("       ExtratoTEF.NoTransacaoAdquirente,")
        sqlComando.AppendLine("       ExtratoTEF.NoTransacaoTefHouse,")
        sqlComando.AppendLine("       ExtratoTEF.VlSaque,")
        sqlComando.AppendLine("       ExtratoTEF.VlTransacao")
        sqlComando.AppendLine("FROM   ExtratoTEF With (NoLock)")

        Dim _primeiraOpercao As Boolean

        If IdExtratoTef <> 0 Then
            If Not _primeiraOpercao Then
                sqlComando.AppendLine("WHERE    ")
                _primeiraOpercao = True
            Else
                sqlComando.AppendLine("         And ")
            End If
            sqlComando.AppendLine("ExtratoTEF.IdExtratoTef=@IdExtratoTef")
        End If

        Return sqlComando.ToString()
    End Function

    ''' <summary>
    ''' Returns only the checksum column. With a nonzero id, it gives the checksum of the matching
    ''' row. With 0, it gives one checksum per row in the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdExtratoTef As Integer) As String

        Dim sqlComando As New StringBuilder
        sqlComando.AppendLine("SELECT ")
        sqlComando.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlComando.AppendLine("FROM   ExtratoTEF With (NoLock)")

        Dim _primeiraOpercao As Boolean

        If IdExtratoTef <> 0 Then
            If Not _primeiraOpercao Then
                sqlComando.AppendLine("WHERE    ")
                _primeiraOpercao = True
            Else
                sqlComando.AppendLine("         And ")
            End If
            sqlComando.AppendLine("ExtratoTEF.IdExtratoTef=@IdExtratoTef")
        End If

        Return sqlComando.ToString()
    End Function

    ''' <summary>
    ''' All 22 columns, including IdExtratoTef, are listed explicitly, so the caller supplies the
    ''' key, for example from _consultarSQLSelectIdentificador, and binds 22 parameters. The column
    ''' list and the VALUES list pair up by position, so a new column must be added at the same
    ''' place in both.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim sqlComando As New StringBuilder
        sqlComando.AppendLine("INSERT INTO ExtratoTEF")
        sqlComando.AppendLine("           (DsAutorizacao")
        sqlComando.AppendLine("           ,DsEstadoTransacao")
        sqlComando.AppendLine("           ,DsLoja")
        sqlComando.AppendLine("           ,DsModoEntrada")
        sqlComando.AppendLine("           ,DsNumeroCartao")
        sqlComando.AppendLine("           ,DsPDV")
        sqlComando.AppendLine("           ,DsTipoCartao")
        sqlComando.AppendLine("           ,DsTipoProduto")
        sqlComando.AppendLine("           ,DtDocumentoFiscal")
        sqlComando.AppendLine("           ,DtTransacao")
        sqlComando.AppendLine("           ,IcDuplicado")
        sqlComando.AppendLine("           ,IdExtratoTef")
        sqlComando.AppendLine("           ,IdTefHouse")
        sqlComando.AppendLine("           ,NmBandeira")
        sqlComando.AppendLine("           ,NmRede")
        sqlComando.AppendLine("           ,NoDocumentoFiscal")
        sqlComando.AppendLine("           ,NoEstabelecimento")
        sqlComando.AppendLine("           ,NoParcela")
        sqlComando.AppendLine("           ,NoTransacaoAdquirente")
        sqlComando.AppendLine("           ,NoTransacaoTefHouse")
        sqlComando.AppendLine("           ,VlSaque")
        sqlComando.AppendLine("           ,VlTransacao)")
        sqlComando.AppendLine("VALUES")
        sqlComando.AppendLine("           (@DsAutorizacao")
        sqlComando.AppendLine("           ,@DsEstadoTransacao")
        sqlComando.AppendLine("           ,@DsLoja")
        sqlComando.AppendLine("           ,@DsModoEntrada")
        sqlComando.AppendLine("           ,@DsNumeroCartao")
        sqlComando.AppendLine("           ,@DsPDV")
        sqlComando.AppendLine("           ,@DsTipoCartao")
        sqlComando.AppendLine("           ,@DsTipoProduto")
        sqlComando.AppendLine("           ,@DtDocumentoFiscal")
        sqlComando.AppendLine("           ,@DtTransacao")
        sqlComando.AppendLine("           ,@IcDuplicado")
        sqlComando.AppendLine("           ,@IdExtratoTef")
        sqlComando.AppendLine("           ,@IdTefHouse")
        sqlComando.AppendLine("           ,@NmBandeira")
        sqlComando.AppendLine("           ,@NmRede")
        sqlComando.AppendLine("           ,@NoDocumentoFiscal")
        sqlComando.AppendLine("           ,@NoEstabelecimento")
        sqlComando.AppendLine("           ,@NoParcela")
        sqlComando.AppendLine("           ,@NoTransacaoAdquirente")
        sqlComando.AppendLine("           ,@NoTransacaoTefHouse")
        sqlComando.AppendLine("           ,@VlSaque")
        sqlComando.AppendLine("           ,@VlTransacao)")

        Return sqlComando.ToString()

    End Function

    Friend Shared Function _consultarSQLUpdate() As String

        Dim sqlComando As New StringBuilder
        sqlComando.AppendLine("Update ExtratoTEF")
        sqlComando.AppendLine("SET    DsAutorizacao = @DsAutorizacao")
        sqlComando.AppendLine("      ,DsEstadoTransacao = @DsEstadoTransacao")
        sqlComando.AppendLine("      ,DsLoja = @DsLoja")
        sqlComando.AppendLine("      ,DsModoEntrada = @DsModoEntrada")
        sqlComando.AppendLine("      ,DsNumeroCartao = @DsNumeroCartao")
        sqlComando.AppendLine("      ,DsPDV = @DsPDV")
        sqlComando.AppendLine("      ,DsTipoCartao = @DsTipoCartao")
        sqlComando.AppendLine("      ,DsTipoProduto = @DsTipoProduto")
        sqlComando.AppendLine("      ,DtDocumentoFiscal = @DtDocumentoFiscal")
        sqlComando.AppendLine("      ,DtTransacao = @DtTransacao")
        sqlComando.AppendLine("      ,IcDuplicado = @IcDuplicado")
        sqlComando.AppendLine("      ,IdTefHouse = @IdTefHouse")
        sqlComando.AppendLine("      ,NmBandeira = @NmBandeira")
        sqlComando.AppendLine("      ,NmRede = @NmRede")
        sqlComando.AppendLine("      ,NoDocumentoFiscal = @NoDocumentoFiscal")
        sqlComando.AppendLine("      ,NoEstabelecimento = @NoEstabelecimento")
        sqlComando.AppendLine("      ,NoParcela = @NoParcela")
        sqlComando.AppendLine("      ,NoTransacaoAdquirente = @NoTransacaoAdquirente")
        sqlComando.AppendLine("      ,NoTransacaoTefHouse = @NoTransacaoTefHouse")
        sqlComando.AppendLine("      ,VlSaque = @VlSaque")
        sqlComando.AppendLine("      ,VlTransacao = @VlTransacao")
        ' IdExtratoTef appears only in the WHERE and not in SET, so this statement can never
        ' change a row's key. An id that matches nothing updates zero rows and raises no error.
        sqlComando.AppendLine("WHERE  IdExtratoTef = @IdExtratoTef")

        Return sqlComando.ToString
    End Function

    Friend Shared Function _consultarSQLDelete() As String

        Dim sqlComando As New StringBuilder

        sqlComando.AppendLine("DELETE ")
        sqlComando.AppendLine("FROM   ExtratoTEF")
        sqlComando.AppendLine("WHERE  IdExtratoTef = @IdExtratoTef")

        Return sqlComando.ToString

    End Function

    Friend Shared Function _consultarExtratoFEFSQL() As String

        Dim sqlComando As New StringBuilder

        sqlComando.AppendLine("Select ExtratoTEF.IdExtratoTef,")
        sqlComando.AppendLine("     ExtratoTEF.IdTefHouse,")
        sqlComando.AppendLine("     ExtratoTEF.DtTransacao,")
        sqlComando.AppendLine("     ExtratoTEF.DsLoja,")
        sqlComando.AppendLine("     ExtratoTEF.DsNumeroCartao,")
        sqlComando.AppendLine("     ExtratoTEF.DsPDV,")
        sqlComando.AppendLine("     ExtratoTEF.NoTransacaoTefHouse,")
        sqlComando.AppendLine("     ExtratoTEF.NoTransacaoAdquirente,")
        sqlComando.AppendLine("     ExtratoTEF.VlTransacao,")
        sqlComando.AppendLine("     ExtratoTEF.VlSaque,")
        sqlComando.AppendLine("     ExtratoTEF.NmRede,")
        sqlComando.AppendLine("     ExtratoTEF.DsTipoProduto,")
        sqlComando.AppendLine("     ExtratoTEF.DsAutorizacao,")
        sqlComando.AppendLine("     ExtratoTEF.NoEstabelecimento,")
        sqlComando.AppendLine("     ExtratoTEF.DsModoEntrada,")
        sqlComando.AppendLine("     ExtratoTEF.DtDocumentoFiscal,")
        sqlComando.AppendLine("     ExtratoTEF.NmBandeira,")
        sqlComando.AppendLine("     ExtratoTEF.DsTipoCartao,")
        sqlComando.AppendLine("     ExtratoTEF.NoParcela,")
        sqlComando.AppendLine("     ExtratoTEF.DsEstadoTransacao,")
        sqlComando.AppendLine("     ExtratoTEF.NoDocumentoFiscal,")
        sqlComando.AppendLine("     ExtratoTEF.IcDuplicado")
        ' Unlike the other selects, this FROM has no NoLock hint, so it reads with the database's
        ' normal locking.
        sqlComando.AppendLine("From ExtratoTEF")
        ' The provider parameter picks the ParametroTEF row, and statement rows are tied to it
        ' by a matching DsLoja and the same provider.
        sqlComando.AppendLine("     INNER Join ParametroTEF ON ParametroTEF.IdTefHouse = @IdTefHouse")
        ' If ParametroTEF holds two rows for the same provider and store, each matching statement
        ' row comes back once per ParametroTEF row, because these are inner joins.
        sqlComando.AppendLine("                                And ParametroTEF.DsLoja = ExtratoTEF.DsLoja")
        sqlComando.AppendLine("                                And ExtratoTEF.IdTefHouse = ParametroTEF.IdTefHouse")
        ' Cliente is joined only to reach the tax id column. A ParametroTEF row whose IdCliente
        ' has no Cliente row drops its statement rows from the result.
        sqlComando.AppendLine("     INNER Join Cliente ON Cliente.IdCliente = ParametroTEF.IdCliente")
        sqlComando.AppendLine("WHERE Cliente.CdCnpjOucCpf = @DsCNPJ")
        ' The strict greater-than excludes the row with the given id itself. For example,
        ' @IdExtratoTef = 100 returns ids 101 and up, and 0 returns every matching row with a
        ' positive id.
        sqlComando.AppendLine("      And ExtratoTEF.IdExtratoTef > @IdExtratoTef")

        Return sqlComando.ToString

    End Function

#End Region

End Class
