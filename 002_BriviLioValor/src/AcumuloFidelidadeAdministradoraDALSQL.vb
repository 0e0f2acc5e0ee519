' Builds SQL text for the AcumuloFidelidadeAdministradora table and returns it as strings: an
' identifier draw, filtered and keyed selects, a checksum-only select, insert, update, delete and
' two per-CPF counts. The methods run nothing; each caller must execute the text and bind the
' named parameters it contains. The filtering builders share one pattern: a local flag records
' whether WHERE has been written, so the first active filter opens the clause and every later one
' is prefixed with And. A filter is active only when its argument differs from its default (0,
' empty string or Nothing), so which parameters must be bound depends on the arguments passed.
' Insert and update use underscore parameter names such as @Cd_PessoaUsuaria, while the selects
' use names without underscores such as @CdPessoaUsuaria.
Imports System.Text

''' <summary>
''' Holds only Shared functions and no fields, so nothing is kept between calls and each call builds
''' a fresh StringBuilder.
''' </summary>
Friend Class AcumuloFidelidadeAdministradoraDALSQL

    ''' <summary>
    ''' Returns a two-statement batch. The SELECT runs before the UPDATE, so the identifier it
    ''' returns is built from the counter value before the increment. The number is made by joining
    ''' two numbers as text and converting the result back to integer: a counter of 57 and a No_BD
    ''' of 3 give "57" + "3" = "573", or 573. SQL Server raises a conversion error once the joined
    ''' digits exceed the int range.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim varSQL As New StringBuilder
        varSQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        varSQL.AppendLine("FROM    SequenciadorGeral, Parametro")
        varSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_AcumuloFidelidadeAdministradora'")

        ' The same Nm_Atributo filter as the SELECT, so the increment touches the counter row that
        ' was just read and the next draw gets the next number.
        varSQL.AppendLine("UPDATE SequenciadorGeral ")
        varSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        varSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_AcumuloFidelidadeAdministradora'")

        Return varSQL.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0, _
                                               Optional ByVal CdProgramaFidelidadeAdministradora As Integer = 0, _
                                               Optional ByVal CdAcumuloFidelidadeAdministradora As Integer = 0, _
                                               Optional ByVal DsCPFCliente As String = "", _
                                               Optional ByVal CdTipoNF As Integer = Nothing, _
                                               Optional ByVal NoNota As Integer = Nothing, _
                                               Optional ByVal NoAndamento As Integer = Nothing, _
                                               Optional ByVal DsIdentificacaoVenda As String = "", _
                                               Optional ByVal DtInicial As Date = Nothing, _
                                               Optional ByVal DtFinal As Date = Nothing) As String

        Dim varSQL As New StringBuilder
        varSQL.AppendLine("SELECT ")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Cd_AcumuloFidelidadeAdministradora,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Cd_PessoaUsuaria,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Ds_CPFCliente,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Ds_IdentificacaoVenda,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Dt_AcumuloFidelidadeAdministradora,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Dt_Fechamento,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Dt_Vencimento,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Ic_Fechada,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Ic_Sincronizado,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.No_Andamento,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.No_BDFezAtualizacao,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.No_ContasAPagar,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Vl_Compra,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Vl_CustoAcumuloFidelidadeAdministradora,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Nm_Usuario,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Ds_Json,")
        ' The CASE has no ELSE, so any No_Andamento other than 1, 2 or 4, including NULL, yields
        ' NULL in Ds_Andamento.
        varSQL.AppendLine("       Case No_Andamento When 1 Then 'PENDENTE'")
        varSQL.AppendLine("                         When 2 Then 'FINALIZADO'")
        varSQL.AppendLine("						 When 4 Then 'CANCELADO'")
        varSQL.AppendLine("       End As Ds_Andamento,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradoraNotaSaida.No_Nota,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradoraNotaSaida.Cd_TipoNF,")
        ' The star covers every column of the joined row, including No_Nota and Cd_TipoNF from the
        ' note table, so a change in either table changes this value.
        varSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        varSQL.AppendLine("FROM   AcumuloFidelidadeAdministradora")
        ' The LEFT JOIN keeps accumulations with no matching note row and returns NULL in No_Nota
        ' and Cd_TipoNF for them. An accumulation with several note rows comes back once per note.
        ' The join matches on both Cd_PessoaUsuaria and the accumulation code.
        varSQL.AppendLine("       LEFT JOIN AcumuloFidelidadeAdministradoraNotaSaida On AcumuloFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria = AcumuloFidelidadeAdministradora.Cd_PessoaUsuaria")
        varSQL.AppendLine("                                                          And AcumuloFidelidadeAdministradoraNotaSaida.Cd_AcumuloFidelidadeAdministradora = AcumuloFidelidadeAdministradora.Cd_AcumuloFidelidadeAdministradora")

        ' Starts False, so the first filter that applies writes WHERE and flips it; every later
        ' filter is prefixed with And.
        Dim varIcPrimeiroWhere As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not varIcPrimeiroWhere Then
                varSQL.AppendLine("WHERE    ")
                varIcPrimeiroWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("AcumuloFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProgramaFidelidadeAdministradora <> 0 Then
            If Not varIcPrimeiroWhere Then
                varSQL.AppendLine("WHERE    ")
                varIcPrimeiroWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("AcumuloFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora=@CdProgramaFidelidadeAdministradora")
        End If

        If CdAcumuloFidelidadeAdministradora <> 0 Then
            If Not varIcPrimeiroWhere Then
                varSQL.AppendLine("WHERE    ")
                varIcPrimeiroWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("AcumuloFidelidadeAdministradora.Cd_AcumuloFidelidadeAdministradora=@CdAcumuloFidelidadeAdministradora")
        End If

        ' VB string comparison treats Nothing as equal to String.Empty, so passing Nothing also
        ' leaves out the CPF filter.
        If DsCPFCliente <> String.Empty Then
            If Not varIcPrimeiroWhere Then
                varSQL.AppendLine("WHERE    ")
                varIcPrimeiroWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("AcumuloFidelidadeAdministradora.Ds_CPFCliente =@DsCPFCliente")
        End If

        ' Comparing an Integer with Nothing compares it with 0, so this is the same test as
        ' CdTipoNF <> 0.
        If CdTipoNF <> Nothing Then
            If Not varIcPrimeiroWhere Then
                varSQL.AppendLine("WHERE    ")
                varIcPrimeiroWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            ' This filter targets a column of the left-joined table, so when it is active,
            ' accumulations without a note row never match.
            varSQL.AppendLine("AcumuloFidelidadeAdministradoraNotaSaida.Cd_TipoNF =@CdTipoNF")
        End If

        If NoNota <> Nothing Then
            If Not varIcPrimeiroWhere Then
                varSQL.AppendLine("WHERE    ")
                varIcPrimeiroWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("AcumuloFidelidadeAdministradoraNotaSaida.No_Nota =@NoNota")
        End If

        If NoAndamento <> Nothing Then
            If Not varIcPrimeiroWhere Then
                varSQL.AppendLine("WHERE    ")
                varIcPrimeiroWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("AcumuloFidelidadeAdministradora.No_Andamento =@NoAndamento")
        End If

        If DsIdentificacaoVenda <> String.Empty Then
            If Not varIcPrimeiroWhere Then
                varSQL.AppendLine("WHERE    ")
                varIcPrimeiroWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("AcumuloFidelidadeAdministradora.Ds_IdentificacaoVenda =@DsIdentificacaoVenda")
        End If

        ' The range applies only when both dates are set; a Date left as Nothing is Date.MinValue,
        ' so one bound on its own is ignored and no date filter is added.
        If DtInicial <> Nothing AndAlso DtFinal <> Nothing Then
            If Not varIcPrimeiroWhere Then
                varSQL.AppendLine("WHERE    ")
                varIcPrimeiroWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            ' Convert(Date, ...) drops the time of day, so a row stamped at 18:00 on the day of
            ' @DtFinal still falls inside the range. BETWEEN includes both ends.
            varSQL.AppendLine("Convert(Date,AcumuloFidelidadeAdministradora.Dt_AcumuloFidelidadeAdministradora) Between @DtInicial And @DtFinal")

        End If

        Return varSQL.ToString

    End Function

    ''' <summary>
    ''' Same column list, join and checksum as _consultarSQLSelect, but filtered only by the
    ''' accumulation code and user code. The arguments are ByRef yet only read. With both at zero
    ''' the text has no WHERE and returns the whole table.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdAcumuloFidelidadeAdministradora As Integer, _
                                     ByRef CdPessoaUsuaria As Integer) As String

        Dim varSQL As New StringBuilder
        varSQL.AppendLine("SELECT ")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Cd_AcumuloFidelidadeAdministradora,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Cd_PessoaUsuaria,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Ds_CPFCliente,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Ds_IdentificacaoVenda,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Dt_AcumuloFidelidadeAdministradora,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Dt_Fechamento,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Dt_Vencimento,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Ic_Fechada,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Ic_Sincronizado,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.No_Andamento,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.No_BDFezAtualizacao,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.No_ContasAPagar,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Vl_Compra,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Vl_CustoAcumuloFidelidadeAdministradora,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Nm_Usuario,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Ds_Json,")
        varSQL.AppendLine("       Case No_Andamento When 1 Then 'PENDENTE'")
        varSQL.AppendLine("                         When 2 Then 'FINALIZADO'")
        varSQL.AppendLine("						 When 4 Then 'CANCELADO'")
        varSQL.AppendLine("       End As Ds_Andamento,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradoraNotaSaida.No_Nota,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradoraNotaSaida.Cd_TipoNF,")
        varSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        varSQL.AppendLine("FROM   AcumuloFidelidadeAdministradora")
        varSQL.AppendLine("       LEFT JOIN AcumuloFidelidadeAdministradoraNotaSaida On AcumuloFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria = AcumuloFidelidadeAdministradora.Cd_PessoaUsuaria")
        varSQL.AppendLine("                                                          And AcumuloFidelidadeAdministradoraNotaSaida.Cd_AcumuloFidelidadeAdministradora = AcumuloFidelidadeAdministradora.Cd_AcumuloFidelidadeAdministradora")

        Dim varIcPrimeiroWhere As Boolean

        ' Key filters are appended in the order accumulation code, then user code; either one may
        ' be left out by passing 0.
        If CdAcumuloFidelidadeAdministradora <> 0 Then
            If Not varIcPrimeiroWhere Then
                varSQL.AppendLine("WHERE    ")
                varIcPrimeiroWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("AcumuloFidelidadeAdministradora.Cd_AcumuloFidelidadeAdministradora=@CdAcumuloFidelidadeAdministradora")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not varIcPrimeiroWhere Then
                varSQL.AppendLine("WHERE    ")
                varIcPrimeiroWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("AcumuloFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return varSQL.ToString
    End Function

    ''' <summary>
    ''' Reads only the base table's columns, with no note join, no Ds_Andamento and no checksum, so
    ''' each matching accumulation gives at most one row. The filter rules are the same as
    ''' _obterSQLSelect, including no WHERE when both keys are 0.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdAcumuloFidelidadeAdministradora As Integer, _
                                     ByRef CdPessoaUsuaria As Integer) As String
        Dim varSQL As New StringBuilder
        varSQL.AppendLine("SELECT ")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Cd_AcumuloFidelidadeAdministradora,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Cd_PessoaUsuaria,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Ds_CPFCliente,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Ds_IdentificacaoVenda,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Dt_AcumuloFidelidadeAdministradora,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Dt_Fechamento,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Dt_Vencimento,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Ic_Fechada,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Ic_Sincronizado,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.No_Andamento,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.No_BDFezAtualizacao,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.No_ContasAPagar,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Vl_Compra,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Vl_CustoAcumuloFidelidadeAdministradora,")
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Nm_Usuario,")
        ' No trailing comma here because this is the last column of the list; adding a column
        ' after it needs a comma added to this line.
        varSQL.AppendLine("       AcumuloFidelidadeAdministradora.Ds_Json")
        varSQL.AppendLine("FROM   AcumuloFidelidadeAdministradora")
        Dim varIcPrimeiroWhere As Boolean

        If CdAcumuloFidelidadeAdministradora <> 0 Then
            If Not varIcPrimeiroWhere Then
                varSQL.AppendLine("WHERE    ")
                varIcPrimeiroWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("AcumuloFidelidadeAdministradora.Cd_AcumuloFidelidadeAdministradora=@CdAcumuloFidelidadeAdministradora")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not varIcPrimeiroWhere Then
                varSQL.AppendLine("WHERE    ")
                varIcPrimeiroWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("AcumuloFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return varSQL.ToString
    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) over the base table's columns for the rows matching the
    ''' keys. It does not join the note table, so its value covers fewer columns than the
    ''' No_CheckSum returned by the full selects for the same key.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAcumuloFidelidadeAdministradora As Integer, _
                                                     ByRef CdPessoaUsuaria As Integer) As String

        Dim varSQL As New StringBuilder
        varSQL.AppendLine("SELECT ")
        varSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        varSQL.AppendLine("FROM   AcumuloFidelidadeAdministradora")

        Dim varIcPrimeiroWhere As Boolean

        If CdAcumuloFidelidadeAdministradora <> 0 Then
            If Not varIcPrimeiroWhere Then
                varSQL.AppendLine("WHERE    ")
                varIcPrimeiroWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("AcumuloFidelidadeAdministradora.Cd_AcumuloFidelidadeAdministradora=@CdAcumuloFidelidadeAdministradora")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not varIcPrimeiroWhere Then
                varSQL.AppendLine("WHERE    ")
                varIcPrimeiroWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("AcumuloFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return varSQL.ToString
    End Function

    ''' <summary>
    ''' Every column, including both key columns, comes from a parameter, so the caller must bind
    ''' all seventeen @-names with underscores. The accumulation code is not generated by this
    ''' statement.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim varSQL As New StringBuilder
        varSQL.AppendLine("INSERT INTO AcumuloFidelidadeAdministradora")
        varSQL.AppendLine("           (Cd_AcumuloFidelidadeAdministradora")
        varSQL.AppendLine("           ,Cd_PessoaUsuaria")
        varSQL.AppendLine("           ,Cd_ProgramaFidelidadeAdministradora")
        varSQL.AppendLine("           ,Ds_CPFCliente")
        varSQL.AppendLine("           ,Ds_IdentificacaoVenda")
        varSQL.AppendLine("           ,Dt_AcumuloFidelidadeAdministradora")
        varSQL.AppendLine("           ,Dt_Fechamento")
        varSQL.AppendLine("           ,Dt_Vencimento")
        varSQL.AppendLine("           ,Ic_Fechada")
        varSQL.AppendLine("           ,Ic_Sincronizado")
        varSQL.AppendLine("           ,No_Andamento")
        varSQL.AppendLine("           ,No_BDFezAtualizacao")
        varSQL.AppendLine("           ,No_ContasAPagar")
        varSQL.AppendLine("           ,Vl_Compra")
        varSQL.AppendLine("           ,Vl_CustoAcumuloFidelidadeAdministradora")
        varSQL.AppendLine("           ,Nm_Usuario")
        ' The closing parenthesis of the column list sits on this line; the VALUES list below must
        ' keep the same order and count as the columns above.
        varSQL.AppendLine("           ,Ds_Json)")
        varSQL.AppendLine("VALUES")
        varSQL.AppendLine("           (@Cd_AcumuloFidelidadeAdministradora")
        varSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        varSQL.AppendLine("           ,@Cd_ProgramaFidelidadeAdministradora")
        varSQL.AppendLine("           ,@Ds_CPFCliente")
        varSQL.AppendLine("           ,@Ds_IdentificacaoVenda")
        varSQL.AppendLine("           ,@Dt_AcumuloFidelidadeAdministradora")
        varSQL.AppendLine("           ,@Dt_Fechamento")
        varSQL.AppendLine("           ,@Dt_Vencimento")
        varSQL.AppendLine("           ,@Ic_Fechada")
        varSQL.AppendLine("           ,@Ic_Sincronizado")
        varSQL.AppendLine("           ,@No_Andamento")
        varSQL.AppendLine("           ,@No_BDFezAtualizacao")
        varSQL.AppendLine("           ,@No_ContasAPagar")
        varSQL.AppendLine("           ,@Vl_Compra")
        varSQL.AppendLine("           ,@Vl_CustoAcumuloFidelidadeAdministradora")
        varSQL.AppendLine("           ,@Nm_Usuario")
        varSQL.AppendLine("           ,@Ds_Json)")

        Return varSQL.ToString
    End Function

    ''' <summary>
    ''' Overwrites every non-key column, so each parameter must be bound even when unchanged; a
    ''' missing one fails the statement rather than leaving the column as it was. The two key
    ''' columns are used only in the WHERE and cannot be changed here.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim varSQL As New StringBuilder
        varSQL.AppendLine("Update AcumuloFidelidadeAdministradora")
        varSQL.AppendLine("SET    Cd_ProgramaFidelidadeAdministradora = @Cd_ProgramaFidelidadeAdministradora")
        varSQL.AppendLine("      ,Ds_CPFCliente = @Ds_CPFCliente")
        varSQL.AppendLine("      ,Ds_IdentificacaoVenda = @Ds_IdentificacaoVenda")
        varSQL.AppendLine("      ,Dt_AcumuloFidelidadeAdministradora = @Dt_AcumuloFidelidadeAdministradora")
        varSQL.AppendLine("      ,Dt_Fechamento = @Dt_Fechamento")
        varSQL.AppendLine("      ,Dt_Vencimento = @Dt_Vencimento")
        varSQL.AppendLine("      ,Ic_Fechada = @Ic_Fechada")
        varSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        varSQL.AppendLine("      ,No_Andamento = @No_Andamento")
        varSQL.AppendLine("      ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
        varSQL.AppendLine("      ,No_ContasAPagar = @No_ContasAPagar")
        varSQL.AppendLine("      ,Vl_Compra = @Vl_Compra")
        varSQL.AppendLine("      ,Vl_CustoAcumuloFidelidadeAdministradora = @Vl_CustoAcumuloFidelidadeAdministradora")
        varSQL.AppendLine("      ,Nm_Usuario =@Nm_Usuario")
        varSQL.AppendLine("      ,Ds_Json =@Ds_Json")
        ' Both key columns must match, so the statement affects at most the row with that code for
        ' that user; a wrong pair updates nothing without raising an error.
        varSQL.AppendLine("WHERE  Cd_AcumuloFidelidadeAdministradora = @Cd_AcumuloFidelidadeAdministradora")
        varSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return varSQL.ToString
    End Function

    ''' <summary>
    ''' Deletes by the same composite key as the update. Only the two @-names with underscores are
    ''' needed, and no matching row means zero rows affected.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim varSQL As New StringBuilder
        varSQL.AppendLine("DELETE ")
        varSQL.AppendLine("FROM   AcumuloFidelidadeAdministradora")
        varSQL.AppendLine("WHERE  Cd_AcumuloFidelidadeAdministradora = @Cd_AcumuloFidelidadeAdministradora")
        varSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return varSQL.ToString
    End Function


    Friend Shared Function _obterAcumuloPorMesOuDiaPorCPFSQL(ByVal IcIncluirDia As Boolean) As String
        Dim varSQL As StringBuilder = New StringBuilder

        varSQL.AppendLine("Select COUNT(*) As Qt_AcumuloFidelidadeAdministradora")
        varSQL.AppendLine("From  AcumuloFidelidadeAdministradora")
        ' Year and month are compared separately, so the same month number in another year is
        ' excluded.
        varSQL.AppendLine("Where Year(Dt_AcumuloFidelidadeAdministradora) = Year(@DtConsulta)")
        varSQL.AppendLine("      And MONTH(Dt_AcumuloFidelidadeAdministradora) = MONTH(@DtConsulta)")
        varSQL.AppendLine("      And Ds_CPFCliente = @DsCPFCliente")
        ' The day predicate is appended last and only when requested, so the parameters to bind
        ' are @DtConsulta and @DsCPFCliente either way.
        If IcIncluirDia Then varSQL.AppendLine("      And DAY(Dt_AcumuloFidelidadeAdministradora) = DAY(@DtConsulta)")

        Return varSQL.ToString
    End Function

    ''' <summary>
    ''' Same shape as _obterAcumuloPorMesOuDiaPorCPFSQL but counts rows of
    ''' ResgateFidelidadeAdministradora, filtered by Dt_Fechamento instead of the accumulation date.
    ''' The result column is Qt_ResgateFidelidadeAdministradora.
    ''' </summary>
    Friend Shared Function _obterRecebimentoBeBluePorMesOuDiaPorCPFSQL(ByVal IcIncluirDia As Boolean) As String

        Dim varSQL As StringBuilder = New StringBuilder

        varSQL.AppendLine("SELECT COUNT(*) As Qt_ResgateFidelidadeAdministradora")
        varSQL.AppendLine("FROM   ResgateFidelidadeAdministradora")
        ' Rows whose Dt_Fechamento is NULL make Year() return NULL, so they never match and are
        ' not counted.
        varSQL.AppendLine("WHERE  Year(Dt_Fechamento) = Year(@DtConsulta)")
        varSQL.AppendLine("       And MONTH(Dt_Fechamento) = MONTH(@DtConsulta)")
        varSQL.AppendLine("       And Ds_CPFCliente = @DsCPFCliente")
        ' Adds the day-of-month match only when IcIncluirDia is True; otherwise every rescue
        ' closed in that month and year for the CPF is counted.
        If IcIncluirDia Then varSQL.AppendLine("      And DAY(Dt_Fechamento) = DAY(@DtConsulta)")

        Return varSQL.ToString

    End Function

End Class
