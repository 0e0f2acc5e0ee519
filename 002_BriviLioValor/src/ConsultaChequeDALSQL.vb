' Builds the SQL text for reading, inserting, updating and deleting rows of the ConsultaCheque
' table, plus statements that store and check integrity values for single rows and for the table
' as a whole. Every method is Shared and only returns a string; none opens a connection or binds
' values, so the caller must create a command from the text and add each @ parameter it names. The
' select builders grow a WHERE clause piece by piece, starting it with the first filter that has a
' value and joining later ones with And. The write statements and the row-level integrity checks
' pick one row by agency, bank, account and document identifier. Each integrity check compares
' against a value written earlier by its matching update statement.
Imports System.Text

''' <summary>
''' Holds no fields; each method builds its own StringBuilder, so no text is shared between calls
''' and they may be made in any order.
''' </summary>
Friend Class ConsultaChequeDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New StringBuilder
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Builds a filtered select over the full row: an optional argument left at its default adds no
    ''' condition, and any other value adds one condition on its column. Integer and Date defaults
    ''' are their Nothing values (0 and the minimum Date), so agency 0 or bank 0 cannot be searched
    ''' for here. String arguments must not be Nothing because Trim is called on them, and a value
    ''' made only of spaces counts as absent.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(
                Optional ByVal CdAgencia As Integer = 0,
                Optional ByVal CdBanco As Integer = 0,
                Optional ByVal CdCgcCpf0 As String = "",
                Optional ByVal CdCgcCpf1 As String = "",
                Optional ByVal CdCmc7 As String = "",
                Optional ByVal CdConta As String = "",
                Optional ByVal DtConsulta As Date = Nothing,
                Optional ByVal DtVencimentoInicial As Date = Nothing,
                Optional ByVal DtVencimentoFinal As Date = Nothing,
                Optional ByVal NmIdDocumento As String = "") As String

        ' Where stays False until the first condition is written and decides whether the next
        ' condition is introduced by WHERE or by And, so the text never ends up with an empty
        ' WHERE or a leading And.
        Dim Where As Boolean
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ConsultaCheque.Cd_Agencia,")
        SQL.AppendLine("       ConsultaCheque.Cd_Banco,")
        SQL.AppendLine("       ConsultaCheque.Cd_CgcCpf0,")
        SQL.AppendLine("       ConsultaCheque.Cd_CgcCpf1,")
        SQL.AppendLine("       ConsultaCheque.Cd_Cmc7,")
        SQL.AppendLine("       ConsultaCheque.Cd_Conta,")
        SQL.AppendLine("       ConsultaCheque.Cd_Tipo0,")
        SQL.AppendLine("       ConsultaCheque.Cd_Tipo1,")
        SQL.AppendLine("       ConsultaCheque.Dt_Consulta,")
        SQL.AppendLine("       ConsultaCheque.Dt_Vencimento,")
        SQL.AppendLine("       ConsultaCheque.Fl_Consultado,")
        SQL.AppendLine("       ConsultaCheque.Fl_ReceberCheque,")
        SQL.AppendLine("       ConsultaCheque.Hr_Consulta,")
        SQL.AppendLine("       ConsultaCheque.Ic_LiberadoComRestricoes,")
        SQL.AppendLine("       ConsultaCheque.Ic_Sincronizado,")
        SQL.AppendLine("       ConsultaCheque.Nm_IdDocumento,")
        SQL.AppendLine("       ConsultaCheque.Nm_ResConsulta0,")
        SQL.AppendLine("       ConsultaCheque.Nm_ResConsulta1,")
        SQL.AppendLine("       ConsultaCheque.No_DDD0,")
        SQL.AppendLine("       ConsultaCheque.No_DDD1,")
        SQL.AppendLine("       ConsultaCheque.No_DigitoDocumento,")
        SQL.AppendLine("       ConsultaCheque.No_Maquina,")
        SQL.AppendLine("       ConsultaCheque.No_Telefone0,")
        SQL.AppendLine("       ConsultaCheque.No_Telefone1,")
        SQL.AppendLine("       ConsultaCheque.No_TipoConsulta0,")
        SQL.AppendLine("       ConsultaCheque.No_TipoConsulta1,")
        SQL.AppendLine("       ConsultaCheque.Tp_Consulta0,")
        SQL.AppendLine("       ConsultaCheque.Tp_Consulta1,")
        SQL.AppendLine("       ConsultaCheque.Tp_Operacao,")
        SQL.AppendLine("       ConsultaCheque.Vl_Cheque,")
        ' BINARY_CHECKSUM(*) folds every column of the row into one integer returned as
        ' No_CheckSum, including columns not listed above such as No_CheckSumPAF. A caller holding
        ' an earlier read can compare that value with a later one to see whether the row changed.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' Each piece is written with AppendLine, and the line break it adds is what separates
        ' WHERE, And and the conditions as SQL tokens.
        SQL.AppendLine("FROM   ConsultaCheque")

        ' Conditions are appended in a fixed order, each on its own line. For example, CdBanco = 7
        ' and CdConta = "12" with everything else at its default gives FROM, then WHERE, the
        ' Cd_Banco line, a line holding And, and the Upper(Cd_Conta) line, which needs the
        ' parameters @CdBanco and @CdConta.
        If CdAgencia <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' Integer keys are compared with =, so they must match exactly.
            SQL.AppendLine("ConsultaCheque.Cd_Agencia=@CdAgencia")
        End If
        If CdBanco <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ConsultaCheque.Cd_Banco=@CdBanco")
        End If
        ' The column is uppercased before Like and no wildcard is added here, so the caller's
        ' parameter value sets the pattern; without % or _ it acts as an exact match on the
        ' uppercased text.
        If CdCgcCpf0.Trim <> "" Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(ConsultaCheque.Cd_CgcCpf0) Like @CdCgcCpf0")
        End If
        If CdCgcCpf1.Trim <> "" Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(ConsultaCheque.Cd_CgcCpf1) Like @CdCgcCpf1")
        End If
        If CdCmc7.Trim <> "" Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(ConsultaCheque.Cd_Cmc7) Like @CdCmc7")
        End If
        If CdConta.Trim <> "" Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(ConsultaCheque.Cd_Conta) Like @CdConta")
        End If
        ' Dt_Consulta is compared with =, so any time part in the column and in the parameter must
        ' match as well.
        If DtConsulta <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ConsultaCheque.Dt_Consulta=@DtConsulta")
        End If
        ' The due-date range is applied only when both bounds are set; giving just one bound adds
        ' nothing. Between includes both ends, so a range from a date to the same date selects
        ' values equal to that date.
        If DtVencimentoInicial <> Nothing And DtVencimentoFinal <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ConsultaCheque.Dt_Vencimento Between @DtVencimentoInicial AND @DtVencimentoFinal")
        End If
        If NmIdDocumento.Trim <> "" Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(ConsultaCheque.Nm_IdDocumento) Like @NmIdDocumento")
        End If

        ' The text names only the parameters of the conditions it wrote, so the caller must add
        ' exactly those, named in this style: @CdAgencia, @CdBanco and so on, without underscores.
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Builds the same full-row select, with its checksum column, but filters only on agency, bank,
    ''' account and document identifier, following the same skip-if-default rules as
    ''' _consultarSQLSelect.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdAgencia As Integer, ByRef CdBanco As Integer, ByRef CdConta As String, ByRef NmIdDocumento As String) As String
        Dim Where As Boolean
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ConsultaCheque.Cd_Agencia,")
        SQL.AppendLine("       ConsultaCheque.Cd_Banco,")
        SQL.AppendLine("       ConsultaCheque.Cd_CgcCpf0,")
        SQL.AppendLine("       ConsultaCheque.Cd_CgcCpf1,")
        SQL.AppendLine("       ConsultaCheque.Cd_Cmc7,")
        SQL.AppendLine("       ConsultaCheque.Cd_Conta,")
        SQL.AppendLine("       ConsultaCheque.Cd_Tipo0,")
        SQL.AppendLine("       ConsultaCheque.Cd_Tipo1,")
        SQL.AppendLine("       ConsultaCheque.Dt_Consulta,")
        SQL.AppendLine("       ConsultaCheque.Dt_Vencimento,")
        SQL.AppendLine("       ConsultaCheque.Fl_Consultado,")
        SQL.AppendLine("       ConsultaCheque.Fl_ReceberCheque,")
        SQL.AppendLine("       ConsultaCheque.Hr_Consulta,")
        SQL.AppendLine("       ConsultaCheque.Ic_LiberadoComRestricoes,")
        SQL.AppendLine("       ConsultaCheque.Ic_Sincronizado,")
        SQL.AppendLine("       ConsultaCheque.Nm_IdDocumento,")
        SQL.AppendLine("       ConsultaCheque.Nm_ResConsulta0,")
        SQL.AppendLine("       ConsultaCheque.Nm_ResConsulta1,")
        SQL.AppendLine("       ConsultaCheque.No_DDD0,")
        SQL.AppendLine("       ConsultaCheque.No_DDD1,")
        SQL.AppendLine("       ConsultaCheque.No_DigitoDocumento,")
        SQL.AppendLine("       ConsultaCheque.No_Maquina,")
        SQL.AppendLine("       ConsultaCheque.No_Telefone0,")
        SQL.AppendLine("       ConsultaCheque.No_Telefone1,")
        SQL.AppendLine("       ConsultaCheque.No_TipoConsulta0,")
        SQL.AppendLine("       ConsultaCheque.No_TipoConsulta1,")
        SQL.AppendLine("       ConsultaCheque.Tp_Consulta0,")
        SQL.AppendLine("       ConsultaCheque.Tp_Consulta1,")
        SQL.AppendLine("       ConsultaCheque.Tp_Operacao,")
        SQL.AppendLine("       ConsultaCheque.Vl_Cheque,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ConsultaCheque")
        ' Every filter is optional, so with agency 0, bank 0 and blank strings the statement has
        ' no WHERE and returns every row of the table.
        If CdAgencia <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ConsultaCheque.Cd_Agencia=@CdAgencia")
        End If
        If CdBanco <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ConsultaCheque.Cd_Banco=@CdBanco")
        End If
        If CdConta.Trim <> "" Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(ConsultaCheque.Cd_Conta) Like @CdConta")
        End If
        If NmIdDocumento.Trim <> "" Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(ConsultaCheque.Nm_IdDocumento) Like @NmIdDocumento")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Applies the same filters as _obterSQLSelect but lists the columns without BINARY_CHECKSUM,
    ''' so the result has no No_CheckSum column. The statement only returns the matching rows; it
    ''' counts nothing and returns no flag.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdAgencia As Integer, ByRef CdBanco As Integer, ByRef CdConta As String, ByRef NmIdDocumento As String) As String
        Dim Where As Boolean
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ConsultaCheque.Cd_Agencia,")
        SQL.AppendLine("       ConsultaCheque.Cd_Banco,")
        SQL.AppendLine("       ConsultaCheque.Cd_CgcCpf0,")
        SQL.AppendLine("       ConsultaCheque.Cd_CgcCpf1,")
        SQL.AppendLine("       ConsultaCheque.Cd_Cmc7,")
        SQL.AppendLine("       ConsultaCheque.Cd_Conta,")
        SQL.AppendLine("       ConsultaCheque.Cd_Tipo0,")
        SQL.AppendLine("       ConsultaCheque.Cd_Tipo1,")
        SQL.AppendLine("       ConsultaCheque.Dt_Consulta,")
        SQL.AppendLine("       ConsultaCheque.Dt_Vencimento,")
        SQL.AppendLine("       ConsultaCheque.Fl_Consultado,")
        SQL.AppendLine("       ConsultaCheque.Fl_ReceberCheque,")
        SQL.AppendLine("       ConsultaCheque.Hr_Consulta,")
        SQL.AppendLine("       ConsultaCheque.Ic_LiberadoComRestricoes,")
        SQL.AppendLine("       ConsultaCheque.Ic_Sincronizado,")
        SQL.AppendLine("       ConsultaCheque.Nm_IdDocumento,")
        SQL.AppendLine("       ConsultaCheque.Nm_ResConsulta0,")
        SQL.AppendLine("       ConsultaCheque.Nm_ResConsulta1,")
        SQL.AppendLine("       ConsultaCheque.No_DDD0,")
        SQL.AppendLine("       ConsultaCheque.No_DDD1,")
        SQL.AppendLine("       ConsultaCheque.No_DigitoDocumento,")
        SQL.AppendLine("       ConsultaCheque.No_Maquina,")
        SQL.AppendLine("       ConsultaCheque.No_Telefone0,")
        SQL.AppendLine("       ConsultaCheque.No_Telefone1,")
        SQL.AppendLine("       ConsultaCheque.No_TipoConsulta0,")
        SQL.AppendLine("       ConsultaCheque.No_TipoConsulta1,")
        SQL.AppendLine("       ConsultaCheque.Tp_Consulta0,")
        SQL.AppendLine("       ConsultaCheque.Tp_Consulta1,")
        SQL.AppendLine("       ConsultaCheque.Tp_Operacao,")
        ' Vl_Cheque ends the column list without a comma because no checksum column follows it
        ' here.
        SQL.AppendLine("       ConsultaCheque.Vl_Cheque")
        SQL.AppendLine("FROM   ConsultaCheque")
        If CdAgencia <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ConsultaCheque.Cd_Agencia=@CdAgencia")
        End If
        If CdBanco <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ConsultaCheque.Cd_Banco=@CdBanco")
        End If
        If CdConta.Trim <> "" Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(ConsultaCheque.Cd_Conta) Like @CdConta")
        End If
        If NmIdDocumento.Trim <> "" Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(ConsultaCheque.Nm_IdDocumento) Like @NmIdDocumento")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the BINARY_CHECKSUM(*) value for each matching row, using the same filter
    ''' rules. A caller can compare it with No_CheckSum from an earlier full read without fetching
    ''' the columns again.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAgencia As Integer, ByRef CdBanco As Integer, ByRef CdConta As String, ByRef NmIdDocumento As String) As String
        Dim Where As Boolean
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ConsultaCheque")
        If CdAgencia <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ConsultaCheque.Cd_Agencia=@CdAgencia")
        End If
        If CdBanco <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ConsultaCheque.Cd_Banco=@CdBanco")
        End If
        If CdConta.Trim <> "" Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(ConsultaCheque.Cd_Conta) Like @CdConta")
        End If
        If NmIdDocumento.Trim <> "" Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(ConsultaCheque.Nm_IdDocumento) Like @NmIdDocumento")
        End If

        Return SQL.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New StringBuilder

        ' No_CheckSumPAF is not in the column list, so a new row holds whatever the table supplies
        ' for it until the record checksum update runs. The table count in CheckSumTabela is not
        ' changed either.
        SQL.AppendLine("INSERT INTO ConsultaCheque")
        SQL.AppendLine("           (Cd_Agencia")
        SQL.AppendLine("           ,Cd_Banco")
        SQL.AppendLine("           ,Cd_CgcCpf0")
        SQL.AppendLine("           ,Cd_CgcCpf1")
        SQL.AppendLine("           ,Cd_Cmc7")
        SQL.AppendLine("           ,Cd_Conta")
        SQL.AppendLine("           ,Cd_Tipo0")
        SQL.AppendLine("           ,Cd_Tipo1")
        SQL.AppendLine("           ,Dt_Consulta")
        SQL.AppendLine("           ,Dt_Vencimento")
        SQL.AppendLine("           ,Fl_Consultado")
        SQL.AppendLine("           ,Fl_ReceberCheque")
        SQL.AppendLine("           ,Hr_Consulta")
        SQL.AppendLine("           ,Ic_LiberadoComRestricoes")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Nm_IdDocumento")
        SQL.AppendLine("           ,Nm_ResConsulta0")
        SQL.AppendLine("           ,Nm_ResConsulta1")
        SQL.AppendLine("           ,No_DDD0")
        SQL.AppendLine("           ,No_DDD1")
        SQL.AppendLine("           ,No_DigitoDocumento")
        SQL.AppendLine("           ,No_Maquina")
        SQL.AppendLine("           ,No_Telefone0")
        SQL.AppendLine("           ,No_Telefone1")
        SQL.AppendLine("           ,No_TipoConsulta0")
        SQL.AppendLine("           ,No_TipoConsulta1")
        SQL.AppendLine("           ,Tp_Consulta0")
        SQL.AppendLine("           ,Tp_Consulta1")
        SQL.AppendLine("           ,Tp_Operacao")
        SQL.AppendLine("           ,Vl_Cheque)")
        ' The VALUES list must keep the same order as the column list above, because SQL pairs
        ' columns and values by position.
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Agencia")
        SQL.AppendLine("           ,@Cd_Banco")
        SQL.AppendLine("           ,@Cd_CgcCpf0")
        SQL.AppendLine("           ,@Cd_CgcCpf1")
        SQL.AppendLine("           ,@Cd_Cmc7")
        SQL.AppendLine("           ,@Cd_Conta")
        SQL.AppendLine("           ,@Cd_Tipo0")
        SQL.AppendLine("           ,@Cd_Tipo1")
        SQL.AppendLine("           ,@Dt_Consulta")
        SQL.AppendLine("           ,@Dt_Vencimento")
        SQL.AppendLine("           ,@Fl_Consultado")
        SQL.AppendLine("           ,@Fl_ReceberCheque")
        SQL.AppendLine("           ,@Hr_Consulta")
        SQL.AppendLine("           ,@Ic_LiberadoComRestricoes")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Nm_IdDocumento")
        SQL.AppendLine("           ,@Nm_ResConsulta0")
        SQL.AppendLine("           ,@Nm_ResConsulta1")
        SQL.AppendLine("           ,@No_DDD0")
        SQL.AppendLine("           ,@No_DDD1")
        SQL.AppendLine("           ,@No_DigitoDocumento")
        SQL.AppendLine("           ,@No_Maquina")
        SQL.AppendLine("           ,@No_Telefone0")
        SQL.AppendLine("           ,@No_Telefone1")
        SQL.AppendLine("           ,@No_TipoConsulta0")
        SQL.AppendLine("           ,@No_TipoConsulta1")
        SQL.AppendLine("           ,@Tp_Consulta0")
        SQL.AppendLine("           ,@Tp_Consulta1")
        SQL.AppendLine("           ,@Tp_Operacao")
        SQL.AppendLine("           ,@Vl_Cheque)")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Rewrites every non-key column of the row found by the four key columns. The keys appear only
    ''' in WHERE, so this statement cannot change them; changing a key takes the delete and insert
    ''' statements instead.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("Update ConsultaCheque")
        SQL.AppendLine("SET    Cd_CgcCpf0 = @Cd_CgcCpf0")
        SQL.AppendLine("      ,Cd_CgcCpf1 = @Cd_CgcCpf1")
        SQL.AppendLine("      ,Cd_Cmc7 = @Cd_Cmc7")
        SQL.AppendLine("      ,Cd_Tipo0 = @Cd_Tipo0")
        SQL.AppendLine("      ,Cd_Tipo1 = @Cd_Tipo1")
        SQL.AppendLine("      ,Dt_Consulta = @Dt_Consulta")
        SQL.AppendLine("      ,Dt_Vencimento = @Dt_Vencimento")
        SQL.AppendLine("      ,Fl_Consultado = @Fl_Consultado")
        SQL.AppendLine("      ,Fl_ReceberCheque = @Fl_ReceberCheque")
        SQL.AppendLine("      ,Hr_Consulta = @Hr_Consulta")
        SQL.AppendLine("      ,Ic_LiberadoComRestricoes = @Ic_LiberadoComRestricoes")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_ResConsulta0 = @Nm_ResConsulta0")
        SQL.AppendLine("      ,Nm_ResConsulta1 = @Nm_ResConsulta1")
        SQL.AppendLine("      ,No_DDD0 = @No_DDD0")
        SQL.AppendLine("      ,No_DDD1 = @No_DDD1")
        SQL.AppendLine("      ,No_DigitoDocumento = @No_DigitoDocumento")
        SQL.AppendLine("      ,No_Maquina = @No_Maquina")
        SQL.AppendLine("      ,No_Telefone0 = @No_Telefone0")
        SQL.AppendLine("      ,No_Telefone1 = @No_Telefone1")
        SQL.AppendLine("      ,No_TipoConsulta0 = @No_TipoConsulta0")
        SQL.AppendLine("      ,No_TipoConsulta1 = @No_TipoConsulta1")
        SQL.AppendLine("      ,Tp_Consulta0 = @Tp_Consulta0")
        SQL.AppendLine("      ,Tp_Consulta1 = @Tp_Consulta1")
        SQL.AppendLine("      ,Tp_Operacao = @Tp_Operacao")
        SQL.AppendLine("      ,Vl_Cheque = @Vl_Cheque")
        ' When no row has these four key values, the update affects zero rows and raises no error,
        ' so a caller that needs to know must check the affected-row count.
        SQL.AppendLine("WHERE  Cd_Agencia = @Cd_Agencia")
        SQL.AppendLine("       And Cd_Banco = @Cd_Banco")
        SQL.AppendLine("       And Cd_Conta = @Cd_Conta")
        SQL.AppendLine("       And Nm_IdDocumento = @Nm_IdDocumento")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Deletes by the same four-column key as the update. The count stored by
    ''' _selectUpDateCheckSumDeTabelaPAFSQL is not touched, so it has to be refreshed after a delete
    ''' or an insert, or the table check will report a difference.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   ConsultaCheque")
        SQL.AppendLine("WHERE  Cd_Agencia = @Cd_Agencia")
        SQL.AppendLine("       And Cd_Banco = @Cd_Banco")
        SQL.AppendLine("       And Cd_Conta = @Cd_Conta")
        SQL.AppendLine("       And Nm_IdDocumento = @Nm_IdDocumento")

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Stores in No_CheckSumPAF a checksum over the row's data columns, computed by BINARY_CHECKSUM
    ''' with a fixed string literal as its first argument. _selectValidarCheckSumDeRegistroPAFSQL
    ''' recomputes the same expression, so the literal, the columns and their order must stay
    ''' identical in both methods; otherwise every row will report a difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("Update ConsultaCheque")
        ' Agency, bank, account and document identifier are not in the list, so the stored value
        ' reflects only the columns named here.
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_CgcCpf0")
        SQL.AppendLine("      ,Cd_CgcCpf1")
        SQL.AppendLine("      ,Cd_Cmc7")
        SQL.AppendLine("      ,Cd_Tipo0")
        SQL.AppendLine("      ,Cd_Tipo1")
        SQL.AppendLine("      ,Dt_Consulta")
        SQL.AppendLine("      ,Dt_Vencimento")
        SQL.AppendLine("      ,Fl_Consultado")
        SQL.AppendLine("      ,Fl_ReceberCheque")
        SQL.AppendLine("      ,Hr_Consulta")
        SQL.AppendLine("      ,Ic_LiberadoComRestricoes")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_ResConsulta0")
        SQL.AppendLine("      ,Nm_ResConsulta1")
        SQL.AppendLine("      ,No_DDD0")
        SQL.AppendLine("      ,No_DDD1")
        SQL.AppendLine("      ,No_DigitoDocumento")
        SQL.AppendLine("      ,No_Maquina")
        SQL.AppendLine("      ,No_Telefone0")
        SQL.AppendLine("      ,No_Telefone1")
        SQL.AppendLine("      ,No_TipoConsulta0")
        SQL.AppendLine("      ,No_TipoConsulta1")
        SQL.AppendLine("      ,Tp_Consulta0")
        SQL.AppendLine("      ,Tp_Consulta1")
        SQL.AppendLine("      ,Tp_Operacao")
        SQL.AppendLine("      ,Vl_Cheque)")
        ' This must run again after each insert or update of the row, since a change to any listed
        ' column leaves the stored value out of date. Refreshing No_CheckSumPAF also changes the
        ' row's BINARY_CHECKSUM(*) seen by the select builders.
        SQL.AppendLine("WHERE  Cd_Agencia = @Cd_Agencia")
        SQL.AppendLine("       And Cd_Banco = @Cd_Banco")
        SQL.AppendLine("       And Cd_Conta = @Cd_Conta")
        SQL.AppendLine("       And Nm_IdDocumento = @Nm_IdDocumento")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Records the current row count of ConsultaCheque in the CheckSumTabela row named
    ''' 'ConsultaCheque', so despite the column name the stored value is a count. This is an update
    ''' only, so nothing is written if that CheckSumTabela row does not already exist.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ConsultaCheque)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'ConsultaCheque'")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Returns one row with Qt_DiferencaCheckSum, the live row count minus the stored count. The
    ''' result is 0 when they agree, positive when rows were added and negative when rows were
    ''' removed since the last refresh; for example, 12 rows now against 10 stored gives 2. If
    ''' CheckSumTabela has no 'ConsultaCheque' row, the subquery yields NULL and so does the
    ''' difference.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'ConsultaCheque') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   ConsultaCheque")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Returns Qt_DiferencaCheckSum for the row with the given key. It is 0 when the data columns
    ''' still give the stored No_ChecksumPAF and nonzero when a listed column changed without the
    ''' record checksum being refreshed. No row comes back when the key matches nothing, and the
    ''' result is NULL when No_ChecksumPAF was never set.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New StringBuilder

        ' The subtraction is stored minus recomputed, so a stored 500 against a recomputed 480
        ' gives 20; the sign only shows which of the two is larger.
        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_CgcCpf0")
        SQL.AppendLine("      ,Cd_CgcCpf1")
        SQL.AppendLine("      ,Cd_Cmc7")
        SQL.AppendLine("      ,Cd_Tipo0")
        SQL.AppendLine("      ,Cd_Tipo1")
        SQL.AppendLine("      ,Dt_Consulta")
        SQL.AppendLine("      ,Dt_Vencimento")
        SQL.AppendLine("      ,Fl_Consultado")
        SQL.AppendLine("      ,Fl_ReceberCheque")
        SQL.AppendLine("      ,Hr_Consulta")
        SQL.AppendLine("      ,Ic_LiberadoComRestricoes")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_ResConsulta0")
        SQL.AppendLine("      ,Nm_ResConsulta1")
        SQL.AppendLine("      ,No_DDD0")
        SQL.AppendLine("      ,No_DDD1")
        SQL.AppendLine("      ,No_DigitoDocumento")
        SQL.AppendLine("      ,No_Maquina")
        SQL.AppendLine("      ,No_Telefone0")
        SQL.AppendLine("      ,No_Telefone1")
        SQL.AppendLine("      ,No_TipoConsulta0")
        SQL.AppendLine("      ,No_TipoConsulta1")
        SQL.AppendLine("      ,Tp_Consulta0")
        SQL.AppendLine("      ,Tp_Consulta1")
        SQL.AppendLine("      ,Tp_Operacao")
        SQL.AppendLine("      ,Vl_Cheque) As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   ConsultaCheque")
        ' The key parameters here use the underscored names, matching the insert, update and
        ' delete statements rather than the select builders.
        SQL.AppendLine("WHERE  Cd_Agencia = @Cd_Agencia")
        SQL.AppendLine("       And Cd_Banco = @Cd_Banco")
        SQL.AppendLine("       And Cd_Conta = @Cd_Conta")
        SQL.AppendLine("       And Nm_IdDocumento = @Nm_IdDocumento")

        Return SQL.ToString
    End Function
    Friend Shared Function _verificarSePodeReceberChequeSQL(CdAgencia As Integer,
                                                            CdBanco As Integer,
                                                            CdConta As String,
                                                            NmIdDocumento As String) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("Select Fl_ReceberCheque")
        SQL.AppendLine("From   ConsultaCheque")
        SQL.AppendLine("WHERE  Cd_Agencia = @CdAgencia")
        SQL.AppendLine("       And Cd_Banco = @CdBanco")
        SQL.AppendLine("       And Cd_Conta = @CdConta")
        SQL.AppendLine("       And Nm_IdDocumento = @NmIdDocumento")
        Return SQL.ToString()
    End Function
End Class
