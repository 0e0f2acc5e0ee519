' Builds the SQL text for reading, counting up, inserting, updating and deleting rows of the
' LiberacaoBico table, and returns it as strings for callers to run. No method runs SQL or binds
' values, so the caller must supply every named parameter a string declares. The read builders use
' names such as @CdBico, while the insert, update and delete strings use names such as @Cd_Bico,
' so each string needs its own set of parameter names. A new row's Cd_LiberacaoBico is not
' generated by the insert; a caller can take it from the counter batch and then bind it like any
' other column.
Imports System.Text
Imports BriviLio.Valor.Comum
''' <summary>
''' Holds no fields; every member is a Shared Friend function that only concatenates text, so calls
''' can be made in any order and from any thread.
''' </summary>
Class LiberacaoBicoDALSQL

    ''' <summary>
    ''' Monta a string de consulta de SQLSelectIdentificador do objeto LiberacaoBico.
    ''' </summary>
    ''' <returns>String de consulta de SQLSelectIdentificador</returns>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        ' The order matters: the SELECT reads the counter before the UPDATE raises it, so the
        ' caller receives the number now taken. With No_Sequencial at 41, the batch returns 41 and
        ' leaves 42 behind. Swapping the two statements would return the next number instead.
        ' The read and the increment share one transaction, and the SELECT takes an update lock
        ' held until COMMIT, so a concurrent batch waits instead of reading the same value.
        Dim SQLSelectIdentificador As New StringBuilder
        SQLSelectIdentificador.AppendLine("BEGIN TRANSACTION")
        SQLSelectIdentificador.AppendLine("Select  SequenciadorGeral.No_Sequencial")
        SQLSelectIdentificador.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK)")
        ' The counter row is chosen by the literal in Nm_Atributo, and both WHERE clauses must
        ' name the same row. If no such row exists, the SELECT returns no rows, the UPDATE changes
        ' nothing, and the batch still commits, so the caller gets an empty result instead of a
        ' number.
        SQLSelectIdentificador.AppendLine("WHERE   Nm_Atributo = 'Cd_LiberacaoBico'")
        SQLSelectIdentificador.AppendLine("UPDATE SequenciadorGeral ")
        SQLSelectIdentificador.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQLSelectIdentificador.AppendLine("WHERE  Nm_Atributo = 'Cd_LiberacaoBico'")
        SQLSelectIdentificador.AppendLine("COMMIT TRANSACTION")
        Return SQLSelectIdentificador.ToString()
    End Function

    ''' <summary>
    ''' Monta a string de consulta de SQLSelect do objeto LiberacaoBico.
    ''' </summary>
    ''' <returns>String de consulta de SQLSelect</returns>
    Friend Shared Function _consultarSQLSelect( _
    Optional ByVal CdAbastecimento As Int32 = 0, _
    Optional ByVal CdBico As Byte = 0, _
    Optional ByVal CdCliente As Int32 = 0, _
    Optional ByVal CdFuncionario As Int32 = 0, _
    Optional ByVal CdLiberacaoBico As Int32 = 0, _
    Optional ByVal CdPessoaUsuaria As Int32 = 0, _
    Optional ByVal CdVeiculo As String = "", _
    Optional ByVal DsIdentificadorRFIDCliente As String = "", _
    Optional ByVal DsIdentificadorRFIDFrentista As String = "", _
    Optional ByVal NoSituacao As Int32 = 0) _
     As String
        ' Builds a filtered read in which each argument left at its default adds no condition. For
        ' example, CdBico = 3 and CdCliente = 7 with the rest at defaults gives "WHERE
        ' Cd_Bico=@CdBico And Cd_Cliente=@CdCliente". Conditions always appear in parameter order
        ' and are joined only with And.
        Dim SQLSelect As New StringBuilder
        SQLSelect.AppendLine("SELECT ")
        SQLSelect.AppendLine("       LiberacaoBico.Cd_Abastecimento,")
        SQLSelect.AppendLine("       LiberacaoBico.Cd_Bico,")
        SQLSelect.AppendLine("       LiberacaoBico.Cd_Cliente,")
        SQLSelect.AppendLine("       LiberacaoBico.Cd_Funcionario,")
        SQLSelect.AppendLine("       LiberacaoBico.Cd_LiberacaoBico,")
        SQLSelect.AppendLine("       LiberacaoBico.Cd_PessoaUsuaria,")
        SQLSelect.AppendLine("       LiberacaoBico.Cd_Veiculo,")
        SQLSelect.AppendLine("       LiberacaoBico.Ds_IdentificadorRFIDCliente,")
        SQLSelect.AppendLine("       LiberacaoBico.Ds_IdentificadorRFIDFrentista,")
        SQLSelect.AppendLine("       LiberacaoBico.No_Km,")
        SQLSelect.AppendLine("       LiberacaoBico.No_Situacao,")
        SQLSelect.AppendLine("       LiberacaoBico.Qt_Litros,")
        SQLSelect.AppendLine("       LiberacaoBico.Vl_Limite,")
        SQLSelect.AppendLine("       LiberacaoBico.Vl_Saldo,")
        SQLSelect.AppendLine("       LiberacaoBico.Vl_Total,")
        ' BINARY_CHECKSUM(*) is computed by SQL Server over the columns of each row and returned
        ' under the alias No_CheckSum. Any change to a column usually changes this number, though
        ' two different rows can still give the same value.
        SQLSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' NoLock reads without taking shared locks, so the result can include rows from
        ' transactions that have not yet committed.
        SQLSelect.AppendLine("FROM   LiberacaoBico With (NoLock)")

        ' PrimeiraCondicao starts as False. The first condition that applies writes WHERE and sets
        ' it to True, and each later condition writes And instead. Every condition block below
        ' repeats this pattern, so a new filter must follow it to keep the SQL valid.
        Dim PrimeiraCondicao As Boolean
        ' For Int32, Nothing compares as 0, so a value of 0 means "no filter". Because of this,
        ' these builders cannot select rows whose column is actually 0.
        If CdAbastecimento <> Nothing Then
            If PrimeiraCondicao = False Then
                SQLSelect.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQLSelect.AppendLine("         And ")
            End If
            SQLSelect.AppendLine("LiberacaoBico.Cd_Abastecimento=@CdAbastecimento")
        End If

        ' CdBico is a Byte (0 to 255), and here too 0 is read as "not given".
        If CdBico <> Nothing Then
            If PrimeiraCondicao = False Then
                SQLSelect.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQLSelect.AppendLine("         And ")
            End If
            SQLSelect.AppendLine("LiberacaoBico.Cd_Bico=@CdBico")
        End If

        If CdCliente <> Nothing Then
            If PrimeiraCondicao = False Then
                SQLSelect.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQLSelect.AppendLine("         And ")
            End If
            SQLSelect.AppendLine("LiberacaoBico.Cd_Cliente=@CdCliente")
        End If

        If CdFuncionario <> Nothing Then
            If PrimeiraCondicao = False Then
                SQLSelect.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQLSelect.AppendLine("         And ")
            End If
            SQLSelect.AppendLine("LiberacaoBico.Cd_Funcionario=@CdFuncionario")
        End If

        If CdLiberacaoBico <> Nothing Then
            If PrimeiraCondicao = False Then
                SQLSelect.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQLSelect.AppendLine("         And ")
            End If
            SQLSelect.AppendLine("LiberacaoBico.Cd_LiberacaoBico=@CdLiberacaoBico")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If PrimeiraCondicao = False Then
                SQLSelect.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQLSelect.AppendLine("         And ")
            End If
            SQLSelect.AppendLine("LiberacaoBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' A string that is empty or contains only spaces adds no filter. Trim is used only for
        ' this test; the caller binds @CdVeiculo with whatever value it chooses.
        If CdVeiculo.Trim() <> "" Then
            If PrimeiraCondicao = False Then
                SQLSelect.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQLSelect.AppendLine("         And ")
            End If
            ' The column is upper-cased before LIKE, but the parameter is not. An upper-case
            ' pattern such as "ABC%" therefore matches a stored "abc123", whereas "abc%" matches
            ' nothing with lower-case letters. No wildcards are added, so a value with no % or _
            ' behaves like an exact match.
            SQLSelect.AppendLine("Upper(LiberacaoBico.Cd_Veiculo) Like @CdVeiculo")
        End If

        If DsIdentificadorRFIDCliente.Trim() <> "" Then
            If PrimeiraCondicao = False Then
                SQLSelect.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQLSelect.AppendLine("         And ")
            End If
            ' The same LIKE rules apply here: upper-case the bound value and include any wildcards
            ' yourself.
            SQLSelect.AppendLine("Upper(LiberacaoBico.Ds_IdentificadorRFIDCliente) Like @DsIdentificadorRFIDCliente")
        End If

        If DsIdentificadorRFIDFrentista.Trim() <> "" Then
            If PrimeiraCondicao = False Then
                SQLSelect.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQLSelect.AppendLine("         And ")
            End If
            SQLSelect.AppendLine("Upper(LiberacaoBico.Ds_IdentificadorRFIDFrentista) Like @DsIdentificadorRFIDFrentista")
        End If

        ' A status of 0 cannot be filtered for, because 0 counts as "not given", just as with the
        ' codes above.
        If NoSituacao <> Nothing Then
            If PrimeiraCondicao = False Then
                SQLSelect.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQLSelect.AppendLine("         And ")
            End If
            SQLSelect.AppendLine("LiberacaoBico.No_Situacao=@NoSituacao")
        End If

        ' When every argument keeps its default, no WHERE is written and the query returns every
        ' row in the table.
        Return SQLSelect.ToString()
    End Function

    ''' <summary>
    ''' Monta a string de consulta de SQLSelect do objeto LiberacaoBico.
    ''' </summary>
    ''' <returns>String de consulta de SQLSelect</returns>
    Friend Shared Function _obterSQLSelect( _
      ByRef CdBico As Byte, _
    ByRef CdLiberacaoBico As Int32, _
    ByRef CdPessoaUsuaria As Int32 _
    ) As String
        ' Uses the same column list as _consultarSQLSelect, including No_CheckSum, but filters
        ' only on the three key columns that the update and delete statements also match on. The
        ' arguments are ByRef but are only read, never assigned.
        Dim SQLSelect As New StringBuilder
        SQLSelect.AppendLine("SELECT ")
        SQLSelect.AppendLine("       LiberacaoBico.Cd_Abastecimento,")
        SQLSelect.AppendLine("       LiberacaoBico.Cd_Bico,")
        SQLSelect.AppendLine("       LiberacaoBico.Cd_Cliente,")
        SQLSelect.AppendLine("       LiberacaoBico.Cd_Funcionario,")
        SQLSelect.AppendLine("       LiberacaoBico.Cd_LiberacaoBico,")
        SQLSelect.AppendLine("       LiberacaoBico.Cd_PessoaUsuaria,")
        SQLSelect.AppendLine("       LiberacaoBico.Cd_Veiculo,")
        SQLSelect.AppendLine("       LiberacaoBico.Ds_IdentificadorRFIDCliente,")
        SQLSelect.AppendLine("       LiberacaoBico.Ds_IdentificadorRFIDFrentista,")
        SQLSelect.AppendLine("       LiberacaoBico.No_Km,")
        SQLSelect.AppendLine("       LiberacaoBico.No_Situacao,")
        SQLSelect.AppendLine("       LiberacaoBico.Qt_Litros,")
        SQLSelect.AppendLine("       LiberacaoBico.Vl_Limite,")
        SQLSelect.AppendLine("       LiberacaoBico.Vl_Saldo,")
        SQLSelect.AppendLine("       LiberacaoBico.Vl_Total,")
        SQLSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQLSelect.AppendLine("FROM   LiberacaoBico With (NoLock)")

        Dim PrimeiraCondicao As Boolean
        ' A key part of 0 is dropped from the WHERE clause rather than matched. For example,
        ' CdBico = 2, CdLiberacaoBico = 0 and CdPessoaUsuaria = 5 gives two conditions, and the
        ' query may return several rows.
        If CdBico <> Nothing Then
            If PrimeiraCondicao = False Then
                SQLSelect.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQLSelect.AppendLine("         And ")
            End If
            SQLSelect.AppendLine("LiberacaoBico.Cd_Bico=@CdBico")
        End If
        If CdLiberacaoBico <> Nothing Then
            If PrimeiraCondicao = False Then
                SQLSelect.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQLSelect.AppendLine("         And ")
            End If
            SQLSelect.AppendLine("LiberacaoBico.Cd_LiberacaoBico=@CdLiberacaoBico")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If PrimeiraCondicao = False Then
                SQLSelect.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQLSelect.AppendLine("         And ")
            End If
            SQLSelect.AppendLine("LiberacaoBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQLSelect.ToString()
    End Function

    ''' <summary>
    ''' Monta a string de consulta de SQLSelect do objeto LiberacaoBico.
    ''' </summary>
    ''' <returns>String de consulta de SQLSelect</returns>
    Friend Shared Function _existeSQLSelect( _
   ByRef CdBico As Byte, _
    ByRef CdLiberacaoBico As Int32, _
    ByRef CdPessoaUsuaria As Int32 _
) As String
        ' Identical to _obterSQLSelect, except that the column list ends at Vl_Total with no
        ' checksum. The same rule applies: a key part left at 0 adds no condition.
        Dim SQLSelect As New StringBuilder
        SQLSelect.AppendLine("SELECT ")
        SQLSelect.AppendLine("       LiberacaoBico.Cd_Abastecimento,")
        SQLSelect.AppendLine("       LiberacaoBico.Cd_Bico,")
        SQLSelect.AppendLine("       LiberacaoBico.Cd_Cliente,")
        SQLSelect.AppendLine("       LiberacaoBico.Cd_Funcionario,")
        SQLSelect.AppendLine("       LiberacaoBico.Cd_LiberacaoBico,")
        SQLSelect.AppendLine("       LiberacaoBico.Cd_PessoaUsuaria,")
        SQLSelect.AppendLine("       LiberacaoBico.Cd_Veiculo,")
        SQLSelect.AppendLine("       LiberacaoBico.Ds_IdentificadorRFIDCliente,")
        SQLSelect.AppendLine("       LiberacaoBico.Ds_IdentificadorRFIDFrentista,")
        SQLSelect.AppendLine("       LiberacaoBico.No_Km,")
        SQLSelect.AppendLine("       LiberacaoBico.No_Situacao,")
        SQLSelect.AppendLine("       LiberacaoBico.Qt_Litros,")
        SQLSelect.AppendLine("       LiberacaoBico.Vl_Limite,")
        SQLSelect.AppendLine("       LiberacaoBico.Vl_Saldo,")
        SQLSelect.AppendLine("       LiberacaoBico.Vl_Total")
        SQLSelect.AppendLine("FROM   LiberacaoBico With (NoLock)")

        Dim PrimeiraCondicao As Boolean
        If CdBico <> Nothing Then
            If PrimeiraCondicao = False Then
                SQLSelect.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQLSelect.AppendLine("         And ")
            End If
            SQLSelect.AppendLine("LiberacaoBico.Cd_Bico=@CdBico")
        End If
        If CdLiberacaoBico <> Nothing Then
            If PrimeiraCondicao = False Then
                SQLSelect.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQLSelect.AppendLine("         And ")
            End If
            SQLSelect.AppendLine("LiberacaoBico.Cd_LiberacaoBico=@CdLiberacaoBico")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If PrimeiraCondicao = False Then
                SQLSelect.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQLSelect.AppendLine("         And ")
            End If
            SQLSelect.AppendLine("LiberacaoBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQLSelect.ToString()
    End Function

    ''' <summary>
    ''' Monta a string de consulta de NoCheckSumSQLSelect do objeto LiberacaoBico.
    ''' </summary>
    ''' <returns>String de consulta de NoCheckSumSQLSelect</returns>
    Friend Shared Function _obterNoCheckSumSQLSelect( _
    ByRef CdBico As Byte, _
   ByRef CdLiberacaoBico As Int32, _
    ByRef CdPessoaUsuaria As Int32 _
) As String
        ' Returns only the checksum for the rows that match the given key parts.
        Dim SQLSelect As New StringBuilder
        SQLSelect.AppendLine("SELECT ")
        ' Uses the same expression that _consultarSQLSelect and _obterSQLSelect return as
        ' No_CheckSum. For unchanged rows, a value read earlier and a value read now should
        ' therefore agree.
        SQLSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQLSelect.AppendLine("FROM   LiberacaoBico With (NoLock)")

        Dim PrimeiraCondicao As Boolean
        If CdBico <> Nothing Then
            If PrimeiraCondicao = False Then
                SQLSelect.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQLSelect.AppendLine("         And ")
            End If
            SQLSelect.AppendLine("LiberacaoBico.Cd_Bico=@CdBico")
        End If
        If CdLiberacaoBico <> Nothing Then
            If PrimeiraCondicao = False Then
                SQLSelect.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQLSelect.AppendLine("         And ")
            End If
            SQLSelect.AppendLine("LiberacaoBico.Cd_LiberacaoBico=@CdLiberacaoBico")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If PrimeiraCondicao = False Then
                SQLSelect.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQLSelect.AppendLine("         And ")
            End If
            SQLSelect.AppendLine("LiberacaoBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQLSelect.ToString()
    End Function

    ''' <summary>
    ''' Monta a string de consulta de Insert do objeto LiberacaoBico.
    ''' </summary>
    ''' <returns>String de consulta de Insert</returns>
    Friend Shared Function _consultarSQLInsert() As String
        ' Writes all fifteen columns, including the three key columns and Cd_LiberacaoBico. The
        ' caller must bind each one under its underscored name, for example @Cd_LiberacaoBico.
        Dim SQLInsert As New StringBuilder
        SQLInsert.AppendLine("INSERT INTO LiberacaoBico")
        SQLInsert.AppendLine("           (Cd_Abastecimento")
        SQLInsert.AppendLine("           ,Cd_Bico")
        SQLInsert.AppendLine("           ,Cd_Cliente")
        SQLInsert.AppendLine("           ,Cd_Funcionario")
        SQLInsert.AppendLine("           ,Cd_LiberacaoBico")
        SQLInsert.AppendLine("           ,Cd_PessoaUsuaria")
        SQLInsert.AppendLine("           ,Cd_Veiculo")
        SQLInsert.AppendLine("           ,Ds_IdentificadorRFIDCliente")
        SQLInsert.AppendLine("           ,Ds_IdentificadorRFIDFrentista")
        SQLInsert.AppendLine("           ,No_Km")
        SQLInsert.AppendLine("           ,No_Situacao")
        SQLInsert.AppendLine("           ,Qt_Litros")
        SQLInsert.AppendLine("           ,Vl_Limite")
        SQLInsert.AppendLine("           ,Vl_Saldo")
        SQLInsert.AppendLine("           ,Vl_Total)")
        SQLInsert.AppendLine("VALUES")
        ' The value list is in the same order as the column list, one parameter per column. If a
        ' column is added or removed, both lists must be changed at the same position.
        SQLInsert.AppendLine("           (@Cd_Abastecimento")
        SQLInsert.AppendLine("           ,@Cd_Bico")
        SQLInsert.AppendLine("           ,@Cd_Cliente")
        SQLInsert.AppendLine("           ,@Cd_Funcionario")
        SQLInsert.AppendLine("           ,@Cd_LiberacaoBico")
        SQLInsert.AppendLine("           ,@Cd_PessoaUsuaria")
        SQLInsert.AppendLine("           ,@Cd_Veiculo")
        SQLInsert.AppendLine("           ,@Ds_IdentificadorRFIDCliente")
        SQLInsert.AppendLine("           ,@Ds_IdentificadorRFIDFrentista")
        SQLInsert.AppendLine("           ,@No_Km")
        SQLInsert.AppendLine("           ,@No_Situacao")
        SQLInsert.AppendLine("           ,@Qt_Litros")
        SQLInsert.AppendLine("           ,@Vl_Limite")
        SQLInsert.AppendLine("           ,@Vl_Saldo")
        SQLInsert.AppendLine("           ,@Vl_Total)")

        Return SQLInsert.ToString()
    End Function

    ''' <summary>
    ''' Monta a string de consulta de Update do objeto LiberacaoBico.
    ''' </summary>
    ''' <returns>String de consulta de Update</returns>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Sets every non-key column. Cd_Bico, Cd_LiberacaoBico and Cd_PessoaUsuaria appear only in
        ' the WHERE clause, so this statement cannot change a row's key.
        Dim SQLUpdate As New StringBuilder
        SQLUpdate.AppendLine("Update LiberacaoBico")
        SQLUpdate.AppendLine("SET    Cd_Abastecimento = @Cd_Abastecimento")
        SQLUpdate.AppendLine("      ,Cd_Cliente = @Cd_Cliente")
        SQLUpdate.AppendLine("      ,Cd_Funcionario = @Cd_Funcionario")
        SQLUpdate.AppendLine("      ,Cd_Veiculo = @Cd_Veiculo")
        SQLUpdate.AppendLine("      ,Ds_IdentificadorRFIDCliente = @Ds_IdentificadorRFIDCliente")
        SQLUpdate.AppendLine("      ,Ds_IdentificadorRFIDFrentista = @Ds_IdentificadorRFIDFrentista")
        SQLUpdate.AppendLine("      ,No_Km = @No_Km")
        SQLUpdate.AppendLine("      ,No_Situacao = @No_Situacao")
        SQLUpdate.AppendLine("      ,Qt_Litros = @Qt_Litros")
        SQLUpdate.AppendLine("      ,Vl_Limite = @Vl_Limite")
        SQLUpdate.AppendLine("      ,Vl_Saldo = @Vl_Saldo")
        SQLUpdate.AppendLine("      ,Vl_Total = @Vl_Total")
        ' Unlike the read builders, all three key conditions are always present. A key part of 0
        ' is matched as the value 0, not skipped.
        SQLUpdate.AppendLine("WHERE  Cd_Bico = @Cd_Bico")
        SQLUpdate.AppendLine("       And Cd_LiberacaoBico = @Cd_LiberacaoBico")
        SQLUpdate.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQLUpdate.ToString()
    End Function

    ''' <summary>
    ''' Monta a string de consulta de Delete do objeto LiberacaoBico.
    ''' </summary>
    ''' <returns>String de consulta de Delete</returns>
    Friend Shared Function _consultarSQLDelete() As String
        ' Removes every row whose three key columns equal the bound values. Like the update, it
        ' always includes all three conditions, regardless of whether any value is 0.
        Dim SQLDelete As New StringBuilder
        SQLDelete.AppendLine("DELETE ")
        SQLDelete.AppendLine("FROM   LiberacaoBico")
        SQLDelete.AppendLine("WHERE  Cd_Bico = @Cd_Bico")
        SQLDelete.AppendLine("       And Cd_LiberacaoBico = @Cd_LiberacaoBico")
        SQLDelete.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQLDelete.ToString()
    End Function

End Class
