' Builds SQL Server command text for the Bomba table and returns it as strings; nothing here opens
' a connection or runs a command, so callers execute the text and bind its named parameters. The
' select builders follow one pattern: a fixed column list and joins, then a WHERE clause made from
' whichever optional keys are nonzero or nonempty, joined with And. The insert, update and delete
' texts are fixed and expect every parameter to be bound. The PAF region writes and checks two
' integrity values: a per-row checksum in No_ChecksumPAF and a row count in CheckSumTabela.
Imports System.Text
Imports BriviLio.Valor.Comum

''' <summary>
''' Every member is Shared and builds a new StringBuilder on each call, so the class keeps no state
''' between calls.
''' </summary>
Friend Class BombaDALSQL

#Region "_Consultar"
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQL As New StringBuilder

        Return SQL.ToString

    End Function
    ''' <summary>
    ''' Each optional argument left at its default (0 or empty) adds no filter, so a call with no
    ''' arguments yields a query over every joined row.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdBomba As Integer = 0,
                                               Optional ByVal CdPessoaUsuaria As Integer = 0,
                                               Optional ByVal CdModeloBomba As Integer = 0,
                                               Optional ByVal NmModeloBomba As String = "",
                                               Optional ByVal NmProduto As String = "") As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Bomba.Cd_Bomba,")
        SQL.AppendLine("       Bomba.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Bomba.Cd_ModeloBomba,")
        SQL.AppendLine("       Bomba.Ds_SerieBomba,")
        SQL.AppendLine("       Bomba.Ic_Sincronizado,")
        SQL.AppendLine("       Bomba.No_ChecksumPAF,")
        SQL.AppendLine("       ModeloBomba.Ds_ModeloBomba,")
        ' BINARY_CHECKSUM(*) covers every column of the joined row, so a change in Bomba,
        ' ModeloBomba, Bico or Produto data changes it; _obterNoCheckSumSQLSelect repeats these
        ' same joins so its value can be compared with this one.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Bomba")
        SQL.AppendLine("       INNER JOIN ModeloBomba On ModeloBomba.Cd_ModeloBomba = Bomba.Cd_ModeloBomba")
        ' Bico is joined per pump and user, so a pump with several Bico rows comes back once per
        ' Bico.
        SQL.AppendLine("       LEFT JOIN Bico On Bico.Cd_Bomba = Bomba.Cd_Bomba")
        SQL.AppendLine("                 And Bico.Cd_PessoaUsuaria = Bomba.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = Bico.Cd_Produto")
        SQL.AppendLine("                 And Produto.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")

        ' IncluiuParametro starts False, so the first active filter gets WHERE and later ones get
        ' And; e.g. CdBomba=0 and CdPessoaUsuaria=7 give just "WHERE
        ' Bomba.Cd_PessoaUsuaria=@CdPessoaUsuaria", while CdBomba=3 as well puts "And" before the
        ' second condition.
        Dim IncluiuParametro As Boolean

        If CdBomba <> 0 Then
            If Not IncluiuParametro Then
                SQL.AppendLine("WHERE    ")
                IncluiuParametro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Bomba.Cd_Bomba=@CdBomba")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not IncluiuParametro Then
                SQL.AppendLine("WHERE    ")
                IncluiuParametro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Bomba.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdModeloBomba <> 0 Then
            If Not IncluiuParametro Then
                SQL.AppendLine("WHERE    ")
                IncluiuParametro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Bomba.Cd_ModeloBomba=@CdModeloBomba")
        End If

        If NmModeloBomba <> String.Empty Then
            If Not IncluiuParametro Then
                SQL.AppendLine("WHERE    ")
                IncluiuParametro = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' The name filters use Like with the bound value as given; no wildcards are added
            ' here, so the caller's parameter value decides whether matching is exact or partial.
            SQL.AppendLine("ModeloBomba.Nm_ModeloBomba Like @NmModeloBomba")
        End If

        If NmProduto <> String.Empty Then
            If Not IncluiuParametro Then
                SQL.AppendLine("WHERE    ")
                IncluiuParametro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Produto.Nm_Produto Like @NmProduto")
        End If

        Return SQL.ToString

    End Function
    Friend Shared Function _obterSQLSelect(ByRef CdBomba As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Bomba.Cd_Bomba,")
        SQL.AppendLine("       Bomba.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Bomba.Cd_ModeloBomba,")
        SQL.AppendLine("       Bomba.Ds_SerieBomba,")
        SQL.AppendLine("       Bomba.Ic_Sincronizado,")
        SQL.AppendLine("       Bomba.No_ChecksumPAF,")
        SQL.AppendLine("       ModeloBomba.Ds_ModeloBomba,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Bomba")
        SQL.AppendLine("       INNER JOIN ModeloBomba On ModeloBomba.Cd_ModeloBomba = Bomba.Cd_ModeloBomba")
        SQL.AppendLine("       LEFT JOIN Bico On Bico.Cd_Bomba = Bomba.Cd_Bomba")
        SQL.AppendLine("                 And Bico.Cd_PessoaUsuaria = Bomba.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = Bico.Cd_Produto")
        SQL.AppendLine("                 And Produto.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")

        Dim IncluiuParametro As Boolean

        If CdBomba <> 0 Then
            If Not IncluiuParametro Then
                SQL.AppendLine("WHERE    ")
                IncluiuParametro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Bomba.Cd_Bomba=@CdBomba")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not IncluiuParametro Then
                SQL.AppendLine("WHERE    ")
                IncluiuParametro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Bomba.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString

    End Function
    ''' <summary>
    ''' Reads Bomba alone with no joins, so a pump is found whether or not it has Bico or Produto
    ''' rows; the checksum column is not selected.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdBomba As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Bomba.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Bomba.Cd_Bomba,")
        SQL.AppendLine("       Bomba.Cd_ModeloBomba,")
        SQL.AppendLine("       Bomba.Ds_SerieBomba,")
        SQL.AppendLine("       Bomba.Ic_Sincronizado,")
        SQL.AppendLine("       Bomba.No_ChecksumPAF")
        SQL.AppendLine("FROM   Bomba")

        Dim IncluiuParametro As Boolean

        If CdBomba <> 0 Then
            If Not IncluiuParametro Then
                SQL.AppendLine("WHERE    ")
                IncluiuParametro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Bomba.Cd_Bomba=@CdBomba")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not IncluiuParametro Then
                SQL.AppendLine("WHERE    ")
                IncluiuParametro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Bomba.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString

    End Function
    ''' <summary>
    ''' Returns only the checksum, using the FROM and joins of _consultarSQLSelect; if those joins
    ''' change in one place and not the other, the two No_CheckSum values stop matching for the same
    ''' data.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdBomba As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        SQL.AppendLine("FROM   Bomba")
        SQL.AppendLine("       INNER JOIN ModeloBomba On ModeloBomba.Cd_ModeloBomba = Bomba.Cd_ModeloBomba")
        SQL.AppendLine("       LEFT JOIN Bico On Bico.Cd_Bomba = Bomba.Cd_Bomba")
        SQL.AppendLine("                 And Bico.Cd_PessoaUsuaria = Bomba.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = Bico.Cd_Produto")
        SQL.AppendLine("                 And Produto.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")

        Dim IncluiuParametro As Boolean

        If CdBomba <> 0 Then
            If Not IncluiuParametro Then
                SQL.AppendLine("WHERE    ")
                IncluiuParametro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Bomba.Cd_Bomba=@CdBomba")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not IncluiuParametro Then
                SQL.AppendLine("WHERE    ")
                IncluiuParametro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Bomba.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString

    End Function
#End Region

#Region "_Inserir"
    ''' <summary>
    ''' All six parameters must be bound, including the key Cd_Bomba, which the statement takes from
    ''' the caller rather than generating.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("INSERT INTO Bomba")
        SQL.AppendLine("           (Cd_Bomba")
        SQL.AppendLine("           ,Cd_ModeloBomba")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Ds_SerieBomba")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_ChecksumPAF)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Bomba")
        SQL.AppendLine("           ,@Cd_ModeloBomba")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Ds_SerieBomba")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@No_ChecksumPAF)")

        Return SQL.ToString

    End Function
#End Region

#Region "_Alterar"
    ''' <summary>
    ''' Cd_Bomba and Cd_PessoaUsuaria are only in the WHERE clause, so the key of a row cannot be
    ''' changed through this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("Update Bomba")
        SQL.AppendLine("SET    Cd_ModeloBomba = @Cd_ModeloBomba")
        SQL.AppendLine("      ,Ds_SerieBomba = @Ds_SerieBomba")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        SQL.AppendLine("WHERE  Cd_Bomba = @Cd_Bomba")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQL.ToString

    End Function
#End Region

#Region "_Excluir"
    ''' <summary>
    ''' Both key parameters are required; the pair identifies one pump of one user.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   Bomba")
        SQL.AppendLine("WHERE  Cd_Bomba = @Cd_Bomba")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQL.ToString

    End Function
#End Region

#Region "PAF"
    ''' <summary>
    ''' Writes the per-row checksum that _selectValidarCheckSumDeRegistroPAFSQL later recomputes;
    ''' the argument list of BINARY_CHECKSUM here must stay identical to the one there, or every
    ''' validation reports a difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        'REP-P
        Dim SQL As New StringBuilder

        SQL.AppendLine("Update Bomba")
        ' The checksum is computed by SQL Server from the row's own stored columns, so it reflects
        ' values already saved and must run after the insert or update it covers.
        SQL.AppendLine("Set    No_CheckSumPAF   = BINARY_CHECKSUM('na67ca',Cd_Bomba, Cd_ModeloBomba, Cd_PessoaUsuaria, Ds_SerieBomba)")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_Bomba     = @Cd_Bomba")

        Return SQL.ToString

    End Function
    ''' <summary>
    ''' Stores the current row count of Bomba in the CheckSumTabela row named 'Bomba'; as a plain
    ''' UPDATE it changes nothing if that row does not exist.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        'REP-P OK

        Dim SQL As New StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(Cd_Bomba),0) FROM Bomba)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'Bomba'")

        Return SQL.ToString

    End Function
    ''' <summary>
    ''' Returns a single row whose Qt_DiferencaCheckSum is zero when the stored count matches the
    ''' live count; e.g. 5 pumps with stored 5 give 0, with stored 4 give 1, and with no
    ''' CheckSumTabela row the stored value counts as 0, giving 5.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New StringBuilder

        'REP-P OK
        SQL.AppendLine("SELECT IsNull(Count(Cd_Bomba),0) - ABS(IsNull((SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                                                FROM   CheckSumTabela")
        SQL.AppendLine("                                                WHERE  CheckSumTabela.Nm_Tabela = 'Bomba'),0)) As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM Bomba")

        Return SQL.ToString

    End Function
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        'REP-P
        Dim SQL As New StringBuilder

        ' Subtracts the absolute value of the recomputed checksum from the absolute value of the
        ' stored one, with a NULL stored value read as 0; the result is 0 when the two magnitudes
        ' agree, and no row is returned if the key pair matches no pump.
        SQL.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca',Cd_Bomba, Cd_ModeloBomba, Cd_PessoaUsuaria, Ds_SerieBomba)) As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   Bomba")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_Bomba     = @Cd_Bomba")

        Return SQL.ToString

    End Function
#End Region

End Class
