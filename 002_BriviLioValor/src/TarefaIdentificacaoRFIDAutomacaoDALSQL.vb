' Builds SQL command text for the TarefaIdentificacaoRFIDAutomacao table and returns it as
' strings; the class opens no connection and runs nothing, so the caller executes each string and
' binds every named parameter. The select builders share one pattern: each filter argument left at
' its default is skipped, the first filter used writes WHERE and later ones write And, so with
' every argument at its default the query returns the whole table. The select builders name
' parameters without underscores (@CdAutomacaoBomba), while insert, update and delete use
' underscored names (@Cd_AutomacaoBomba), and the bound names must match each style. New row
' numbers come from _consultarSQLSelectIdentificador, which reads and advances a shared counter
' row.
Imports System.Text

Friend Class TarefaIdentificacaoRFIDAutomacaoDALSQL

#Region "Select"

    ''' <summary>
    ''' Returns a batch that reads the next number for this table and advances the counter in one
    ''' transaction. UPDLOCK with HOLDLOCK keeps the counter row locked from the read until COMMIT,
    ''' so two callers running it at once cannot read the same value. The value returned is the one
    ''' before the increment.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim Retorno = New StringBuilder

        Retorno.AppendLine("BEGIN TRANSACTION")
        ' The number is the counter and Parametro.No_BD joined as text, then turned back into an
        ' integer: counter 57 with No_BD 3 gives "57" + "3" = "573", so 573. The joined digits
        ' must fit in a SQL int or the conversion raises an error.
        Retorno.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")

        ' Parametro is listed without a join condition, so its No_BD is paired with the selected
        ' counter row.
        Retorno.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro")
        Retorno.AppendLine("WHERE  Nm_Atributo = 'No_TarefaIdentificacaoRFIDAutomacao'")

        ' The increment runs after the read in the same transaction, so the next caller reads 58
        ' where this one read 57.
        Retorno.AppendLine("UPDATE SequenciadorGeral ")
        Retorno.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        Retorno.AppendLine("WHERE  Nm_Atributo = 'No_TarefaIdentificacaoRFIDAutomacao'")
        Retorno.AppendLine("COMMIT TRANSACTION")

        Return Retorno.ToString()

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdAutomacaoBomba As Integer = 0,
                                         Optional ByVal CdPessoaUsuaria As Integer = 0,
                                         Optional ByVal DsIdentificadorCartao As String = "",
                                         Optional ByVal IcConcluido As Integer = -1,
                                         Optional ByVal NoTarefa As Integer = 0,
                                         Optional ByVal NoTarefaIdentificacaoRFIDAutomacao As Int64 = 0) As String

        Dim Retorno = New StringBuilder

        Retorno.AppendLine("SELECT ")
        Retorno.AppendLine("       TarefaIdentificacaoRFIDAutomacao.Cd_AutomacaoBomba,")
        Retorno.AppendLine("       TarefaIdentificacaoRFIDAutomacao.Cd_PessoaUsuaria,")
        Retorno.AppendLine("       TarefaIdentificacaoRFIDAutomacao.Ds_IdentificadorCartao,")
        Retorno.AppendLine("       TarefaIdentificacaoRFIDAutomacao.Ic_Concluido,")
        Retorno.AppendLine("       TarefaIdentificacaoRFIDAutomacao.No_Tarefa,")
        Retorno.AppendLine("       TarefaIdentificacaoRFIDAutomacao.No_TarefaIdentificacaoRFIDAutomacao,")
        ' BINARY_CHECKSUM(*) computes one integer over all columns of the row, so a row whose
        ' values change will in most cases return a different No_CheckSum.
        Retorno.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Retorno.AppendLine("FROM   TarefaIdentificacaoRFIDAutomacao")

        ' Starts False, so the first filter added writes WHERE and every later one writes And.
        Dim PrimeiroWhere As Boolean

        If CdAutomacaoBomba <> 0 Then

            If PrimeiroWhere = False Then

                Retorno.AppendLine("WHERE    ")
                PrimeiroWhere = True

            Else

                Retorno.AppendLine("         And ")

            End If
            Retorno.AppendLine("TarefaIdentificacaoRFIDAutomacao.Cd_AutomacaoBomba=@CdAutomacaoBomba")

        End If

        If CdPessoaUsuaria <> 0 Then

            If PrimeiroWhere = False Then

                Retorno.AppendLine("WHERE    ")
                PrimeiroWhere = True

            Else

                Retorno.AppendLine("         And ")

            End If
            Retorno.AppendLine("TarefaIdentificacaoRFIDAutomacao.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        ' Trim is called on the argument, so passing Nothing raises an exception; the default
        ' empty string, or one of only spaces, adds no filter.
        If DsIdentificadorCartao.Trim <> "" Then

            If PrimeiroWhere = False Then

                Retorno.AppendLine("WHERE    ")
                PrimeiroWhere = True

            Else

                Retorno.AppendLine("         And ")

            End If
            ' The column is upper-cased before LIKE, so the bound value is compared against
            ' uppercase text and may carry LIKE wildcards such as %.
            Retorno.AppendLine("Upper(TarefaIdentificacaoRFIDAutomacao.Ds_IdentificadorCartao) Like @DsIdentificadorCartao")

        End If

        If IcConcluido <> -1 Then

            If PrimeiroWhere = False Then

                Retorno.AppendLine("WHERE    ")
                PrimeiroWhere = True

            Else

                Retorno.AppendLine("         And ")

            End If
            Retorno.AppendLine("TarefaIdentificacaoRFIDAutomacao.Ic_Concluido=@IcConcluido")

        End If

        If NoTarefa <> 0 Then

            If PrimeiroWhere = False Then

                Retorno.AppendLine("WHERE    ")
                PrimeiroWhere = True

            Else

                Retorno.AppendLine("         And ")

            End If
            Retorno.AppendLine("TarefaIdentificacaoRFIDAutomacao.No_Tarefa=@NoTarefa")

        End If

        If NoTarefaIdentificacaoRFIDAutomacao <> 0 Then

            If PrimeiroWhere = False Then

                Retorno.AppendLine("WHERE    ")
                PrimeiroWhere = True

            Else

                Retorno.AppendLine("         And ")

            End If
            Retorno.AppendLine("TarefaIdentificacaoRFIDAutomacao.No_TarefaIdentificacaoRFIDAutomacao = @NoTarefaIdentificacaoRFIDAutomacao")

        End If

        ' Appended whatever filters were used, so the rows always come back ordered by task
        ' number.
        Retorno.AppendLine("Order By TarefaIdentificacaoRFIDAutomacao.No_Tarefa")

        _consultarSQLSelect = Retorno.ToString()

    End Function

    ''' <summary>
    ''' Same column list and checksum as _consultarSQLSelect, but it filters only on pump, user and
    ''' row number and adds no ordering. The ByRef arguments are only read here. With all three at 0
    ''' no WHERE is written.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdAutomacaoBomba As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoTarefaIdentificacaoRFIDAutomacao As Int64) As String

        Dim Retorno = New StringBuilder

        Retorno.AppendLine("SELECT ")
        Retorno.AppendLine("       TarefaIdentificacaoRFIDAutomacao.Cd_AutomacaoBomba,")
        Retorno.AppendLine("       TarefaIdentificacaoRFIDAutomacao.Cd_PessoaUsuaria,")
        Retorno.AppendLine("       TarefaIdentificacaoRFIDAutomacao.Ds_IdentificadorCartao,")
        Retorno.AppendLine("       TarefaIdentificacaoRFIDAutomacao.Ic_Concluido,")
        Retorno.AppendLine("       TarefaIdentificacaoRFIDAutomacao.No_Tarefa,")
        Retorno.AppendLine("       TarefaIdentificacaoRFIDAutomacao.No_TarefaIdentificacaoRFIDAutomacao,")
        Retorno.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Retorno.AppendLine("FROM   TarefaIdentificacaoRFIDAutomacao")

        Dim PrimeiroWhere As Boolean

        If CdAutomacaoBomba <> 0 Then

            If PrimeiroWhere = False Then

                Retorno.AppendLine("WHERE    ")
                PrimeiroWhere = True

            Else

                Retorno.AppendLine("         And ")

            End If
            Retorno.AppendLine("TarefaIdentificacaoRFIDAutomacao.Cd_AutomacaoBomba=@CdAutomacaoBomba")

        End If

        If CdPessoaUsuaria <> 0 Then

            If PrimeiroWhere = False Then

                Retorno.AppendLine("WHERE    ")
                PrimeiroWhere = True

            Else

                Retorno.AppendLine("         And ")

            End If
            Retorno.AppendLine("TarefaIdentificacaoRFIDAutomacao.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If NoTarefaIdentificacaoRFIDAutomacao <> 0 Then

            If PrimeiroWhere = False Then

                Retorno.AppendLine("WHERE    ")
                PrimeiroWhere = True

            Else

                Retorno.AppendLine("         And ")

            End If
            Retorno.AppendLine("TarefaIdentificacaoRFIDAutomacao.No_TarefaIdentificacaoRFIDAutomacao = @NoTarefaIdentificacaoRFIDAutomacao")

        End If

        _obterSQLSelect = Retorno.ToString()

    End Function

    ''' <summary>
    ''' Lists the same columns without the checksum and filters on pump, user and row number. The
    ''' row number arrives as a String and is matched with Upper(...) Like, so wildcards in the
    ''' bound value can match several rows. A Nothing string raises on Trim.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdAutomacaoBomba As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoTarefaIdentificacaoRFIDAutomacao As String) As String

        Dim Retorno = New StringBuilder

        Retorno.AppendLine("SELECT ")
        Retorno.AppendLine("       TarefaIdentificacaoRFIDAutomacao.Cd_AutomacaoBomba,")
        Retorno.AppendLine("       TarefaIdentificacaoRFIDAutomacao.Cd_PessoaUsuaria,")
        Retorno.AppendLine("       TarefaIdentificacaoRFIDAutomacao.Ds_IdentificadorCartao,")
        Retorno.AppendLine("       TarefaIdentificacaoRFIDAutomacao.Ic_Concluido,")
        Retorno.AppendLine("       TarefaIdentificacaoRFIDAutomacao.No_Tarefa,")
        Retorno.AppendLine("       TarefaIdentificacaoRFIDAutomacao.No_TarefaIdentificacaoRFIDAutomacao")
        Retorno.AppendLine("FROM   TarefaIdentificacaoRFIDAutomacao")

        Dim PrimeiroWhere As Boolean

        If CdAutomacaoBomba <> 0 Then

            If PrimeiroWhere = False Then

                Retorno.AppendLine("WHERE    ")
                PrimeiroWhere = True

            Else

                Retorno.AppendLine("         And ")

            End If
            Retorno.AppendLine("TarefaIdentificacaoRFIDAutomacao.Cd_AutomacaoBomba=@CdAutomacaoBomba")

        End If

        If CdPessoaUsuaria <> 0 Then

            If PrimeiroWhere = False Then

                Retorno.AppendLine("WHERE    ")
                PrimeiroWhere = True

            Else

                Retorno.AppendLine("         And ")

            End If
            Retorno.AppendLine("TarefaIdentificacaoRFIDAutomacao.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If NoTarefaIdentificacaoRFIDAutomacao.Trim <> "" Then

            If PrimeiroWhere = False Then

                Retorno.AppendLine("WHERE    ")
                PrimeiroWhere = True

            Else

                Retorno.AppendLine("         And ")

            End If
            Retorno.AppendLine("Upper(TarefaIdentificacaoRFIDAutomacao.No_TarefaIdentificacaoRFIDAutomacao) Like @NoTarefaIdentificacaoRFIDAutomacao")

        End If

        _existeSQLSelect = Retorno.ToString()

    End Function

    ''' <summary>
    ''' Returns only the checksum column, using the same three filters as _existeSQLSelect. A caller
    ''' can compare the result with a No_CheckSum read earlier.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAutomacaoBomba As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoTarefaIdentificacaoRFIDAutomacao As String) As String

        Dim Retorno = New StringBuilder

        Retorno.AppendLine("SELECT ")
        Retorno.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Retorno.AppendLine("FROM   TarefaIdentificacaoRFIDAutomacao")

        Dim PrimeiroWhere As Boolean

        If CdAutomacaoBomba <> 0 Then

            If PrimeiroWhere = False Then

                Retorno.AppendLine("WHERE    ")
                PrimeiroWhere = True

            Else

                Retorno.AppendLine("         And ")

            End If
            Retorno.AppendLine("TarefaIdentificacaoRFIDAutomacao.Cd_AutomacaoBomba=@CdAutomacaoBomba")

        End If

        If CdPessoaUsuaria <> 0 Then

            If PrimeiroWhere = False Then

                Retorno.AppendLine("WHERE    ")
                PrimeiroWhere = True

            Else

                Retorno.AppendLine("         And ")

            End If
            Retorno.AppendLine("TarefaIdentificacaoRFIDAutomacao.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If NoTarefaIdentificacaoRFIDAutomacao.Trim <> "" Then

            If PrimeiroWhere = False Then

                Retorno.AppendLine("WHERE    ")
                PrimeiroWhere = True

            Else

                Retorno.AppendLine("         And ")

            End If
            Retorno.AppendLine("Upper(TarefaIdentificacaoRFIDAutomacao.No_TarefaIdentificacaoRFIDAutomacao) Like @NoTarefaIdentificacaoRFIDAutomacao")

        End If

        _obterNoCheckSumSQLSelect = Retorno.ToString()

    End Function

#End Region

#Region "Insert"

    Friend Shared Function _consultarSQLInsert(ByRef NoTarefa As Integer) As String

        Dim Retorno = New StringBuilder

        ' With NoTarefa = 1, an open task-1 row for the same user, pump and card makes the batch
        ' do nothing, and otherwise one row is inserted.
        If NoTarefa = 1 Then

            Retorno.AppendLine("If Not Exists(Select *")
            Retorno.AppendLine("              From   TarefaIdentificacaoRFIDAutomacao")
            Retorno.AppendLine("              Where  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
            Retorno.AppendLine("                     And Cd_AutomacaoBomba = @Cd_AutomacaoBomba")
            Retorno.AppendLine("                     And Ds_IdentificadorCartao = @Ds_IdentificadorCartao")
            Retorno.AppendLine("                     And No_Tarefa = 1")
            Retorno.AppendLine("                     And Ic_Concluido = 0)")
            Retorno.AppendLine("INSERT INTO TarefaIdentificacaoRFIDAutomacao")
            Retorno.AppendLine("           (Cd_AutomacaoBomba")
            Retorno.AppendLine("           ,Cd_PessoaUsuaria")
            Retorno.AppendLine("           ,Ds_IdentificadorCartao")
            Retorno.AppendLine("           ,Ic_Concluido")
            Retorno.AppendLine("           ,No_Tarefa")
            Retorno.AppendLine("           ,No_TarefaIdentificacaoRFIDAutomacao)")
            Retorno.AppendLine("VALUES")
            Retorno.AppendLine("           (@Cd_AutomacaoBomba")
            Retorno.AppendLine("           ,@Cd_PessoaUsuaria")
            Retorno.AppendLine("           ,@Ds_IdentificadorCartao")
            Retorno.AppendLine("           ,@Ic_Concluido")
            Retorno.AppendLine("           ,@No_Tarefa")
            Retorno.AppendLine("           ,@No_TarefaIdentificacaoRFIDAutomacao)")

        Else

            ' Any task number other than 1 shares one open row per user, pump and card with every
            ' other non-1 task. The insert happens only when no such open row exists.
            Retorno.AppendLine("If Not Exists(Select *")
            Retorno.AppendLine("              From   TarefaIdentificacaoRFIDAutomacao")
            Retorno.AppendLine("              Where  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
            Retorno.AppendLine("                     And Cd_AutomacaoBomba = @Cd_AutomacaoBomba")
            Retorno.AppendLine("                     And Ds_IdentificadorCartao = @Ds_IdentificadorCartao")
            Retorno.AppendLine("                     And No_Tarefa <> 1")
            Retorno.AppendLine("                     And Ic_Concluido = 0)")
            Retorno.AppendLine("INSERT INTO TarefaIdentificacaoRFIDAutomacao")
            Retorno.AppendLine("           (Cd_AutomacaoBomba")
            Retorno.AppendLine("           ,Cd_PessoaUsuaria")
            Retorno.AppendLine("           ,Ds_IdentificadorCartao")
            Retorno.AppendLine("           ,Ic_Concluido")
            Retorno.AppendLine("           ,No_Tarefa")
            Retorno.AppendLine("           ,No_TarefaIdentificacaoRFIDAutomacao)")
            Retorno.AppendLine("VALUES")
            Retorno.AppendLine("           (@Cd_AutomacaoBomba")
            Retorno.AppendLine("           ,@Cd_PessoaUsuaria")
            Retorno.AppendLine("           ,@Ds_IdentificadorCartao")
            Retorno.AppendLine("           ,@Ic_Concluido")
            Retorno.AppendLine("           ,@No_Tarefa")
            Retorno.AppendLine("           ,@No_TarefaIdentificacaoRFIDAutomacao)")


            ' Runs after the insert in the same batch. Example: an open row with task 2 exists and
            ' task 3 is sent, so the insert is skipped and this update moves that row to 3. When
            ' the insert just ran with @Ic_Concluido = 0, the new row itself matches, and
            ' No_Tarefa is rewritten with the value it already holds.
            Retorno.AppendLine("If Exists(Select *")
            Retorno.AppendLine("          From   TarefaIdentificacaoRFIDAutomacao")
            Retorno.AppendLine("          Where  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
            Retorno.AppendLine("                 And Cd_AutomacaoBomba = @Cd_AutomacaoBomba")
            Retorno.AppendLine("                 And Ds_IdentificadorCartao = @Ds_IdentificadorCartao")
            Retorno.AppendLine("                 And No_Tarefa <> 1")
            Retorno.AppendLine("                 And Ic_Concluido = 0)")
            Retorno.AppendLine("Update TarefaIdentificacaoRFIDAutomacao")
            Retorno.AppendLine("SET    No_Tarefa = @No_Tarefa")
            Retorno.AppendLine("WHERE  Cd_AutomacaoBomba = @Cd_AutomacaoBomba")
            Retorno.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
            Retorno.AppendLine("       And Ds_IdentificadorCartao = @Ds_IdentificadorCartao")
            Retorno.AppendLine("       And No_Tarefa <> 1")
            Retorno.AppendLine("       And Ic_Concluido = 0")

        End If

        _consultarSQLInsert = Retorno.ToString()

    End Function

#End Region

#Region "Update"

    ''' <summary>
    ''' Changes the card text, completion flag and task number of the row matched by pump, user and
    ''' row number together. Every one of those parameters must be bound, even when its value is
    ''' unchanged.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim Retorno = New StringBuilder

        Retorno.AppendLine("Update TarefaIdentificacaoRFIDAutomacao")
        Retorno.AppendLine("SET    Ds_IdentificadorCartao = @Ds_IdentificadorCartao")
        Retorno.AppendLine("      ,Ic_Concluido = @Ic_Concluido")
        Retorno.AppendLine("      ,No_Tarefa = @No_Tarefa")
        Retorno.AppendLine("WHERE  Cd_AutomacaoBomba = @Cd_AutomacaoBomba")
        Retorno.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Retorno.AppendLine("       And No_TarefaIdentificacaoRFIDAutomacao = @No_TarefaIdentificacaoRFIDAutomacao")

        _consultarSQLUpdate = Retorno.ToString()

    End Function

#End Region

#Region "Delete"

    ''' <summary>
    ''' Deletes only the row matched by pump, user and row number together. If no row matches,
    ''' nothing is removed and no error is raised.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim Retorno = New StringBuilder

        Retorno.AppendLine("DELETE ")
        Retorno.AppendLine("FROM   TarefaIdentificacaoRFIDAutomacao")
        Retorno.AppendLine("WHERE  Cd_AutomacaoBomba = @Cd_AutomacaoBomba")
        Retorno.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Retorno.AppendLine("       And No_TarefaIdentificacaoRFIDAutomacao = @No_TarefaIdentificacaoRFIDAutomacao")

        _consultarSQLDelete = Retorno.ToString()

    End Function

#End Region

End Class
