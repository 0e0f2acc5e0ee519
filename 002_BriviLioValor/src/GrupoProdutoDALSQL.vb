' Builds the SQL text for every database operation on the GrupoProduto table and returns it as
' strings; nothing here opens a connection or runs a query. The select builders add an optional
' WHERE clause, and the general one can also add ORDER BY, but values always travel as
' @-parameters the caller must bind. Ordering text is the only caller input concatenated into the
' SQL, so _consultarSQLSelect checks it with _campoParaOrdenarValido first. The row-count helpers
' keep CheckSumTabela in step with the table and measure the difference.
Imports System.Text
Friend Class GrupoProdutoDALSQL

    ''' <summary>
    ''' Returns a two-statement batch: first the next code is read, then the counter row for
    ''' 'Cd_GrupoProduto' is incremented. The SELECT runs before the UPDATE, so the caller gets the
    ''' value from before the increment.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sSQL As New StringBuilder()

        ' Concatenates the counter and Parametro.No_BD as text before converting back to integer.
        ' Example: No_Sequencial 15 and No_BD 3 give "15" + "3" = "153", so the result is 153.
        sSQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        sSQL.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        sSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_GrupoProduto'")
        sSQL.AppendLine("UPDATE SequenciadorGeral ")
        sSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_GrupoProduto'")

        Return sSQL.ToString()

    End Function

    Friend Shared Function _consultarSQLSelect(Optional CdGrupoProduto As Int32 = 0, Optional NmGrupoProduto As String = "", Optional NmCampoParaOrdernar As String = "") As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       GrupoProduto.Cd_GrupoProduto,")
        sSQL.AppendLine("       GrupoProduto.Ic_Sincronizado,")
        sSQL.AppendLine("       GrupoProduto.Nm_GrupoProduto,")
        sSQL.AppendLine("       GrupoProduto.Tx_Despesa,")
        sSQL.AppendLine("       GrupoProduto.Tx_Margem,")
        sSQL.AppendLine("       GrupoProduto.Vl_Despesa,")
        sSQL.AppendLine("       GrupoProduto.Im_GrupoProduto,")
        ' BINARY_CHECKSUM(*) covers all columns of the row, so any change to a column changes
        ' No_CheckSum. _obterNoCheckSumSQLSelect uses the same expression, so its result can be
        ' compared with this one.
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   GrupoProduto")


        ' Starts False. The first condition emitted writes WHERE and sets it, and any later
        ' condition is joined with And. Example: a code and a name together give "WHERE Cd… And
        ' Upper(Nm…) Like …".
        Dim FoiAplicadowhere As Boolean
        If CdGrupoProduto <> 0 Then
            If Not FoiAplicadowhere Then
                sSQL.AppendLine("WHERE    ")
                FoiAplicadowhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("GrupoProduto.Cd_GrupoProduto=@CdGrupoProduto")
        End If

        If NmGrupoProduto.Trim <> "" Then
            If Not FoiAplicadowhere Then
                sSQL.AppendLine("WHERE    ")
                FoiAplicadowhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            ' The column is uppercased, but the parameter is not. For letters to match whatever
            ' their stored case, the bound @NmGrupoProduto must already be uppercase. Any % or _
            ' wildcards must be part of the bound value.
            sSQL.AppendLine("Upper(GrupoProduto.Nm_GrupoProduto) Like @NmGrupoProduto")
        End If

        If NmCampoParaOrdernar <> String.Empty Then
            ' The ordering text is concatenated into the SQL rather than bound, so anything
            ' outside the allowed column list is rejected with ArgumentException before it reaches
            ' the query.
            If Not _campoParaOrdenarValido(NmCampoParaOrdernar) Then
                Throw New ArgumentException("Campo para ordenação inválido.", "NmCampoParaOrdernar")
            End If
            ' AppendLine ends the "Order By " line, so the field list goes on the next line. SQL
            ' treats the line break as whitespace.
            sSQL.AppendLine("Order By ").Append(NmCampoParaOrdernar)
        End If

        Return sSQL.ToString()

    End Function

    ''' <summary>
    ''' Accepts a comma-separated list in which each item is a known column, optionally prefixed
    ''' with "GrupoProduto.", and optionally followed by ASC or DESC. Example: "Nm_GrupoProduto
    ''' desc, GrupoProduto.Cd_GrupoProduto" is True, and "Nm_GrupoProduto;" is False.
    ''' </summary>
    Private Shared Function _campoParaOrdenarValido(ByVal NmCampoParaOrdernar As String) As Boolean

        Dim campos As String() = {"Cd_GrupoProduto", "Ic_Sincronizado", "Nm_GrupoProduto", "Tx_Despesa", "Tx_Margem", "Vl_Despesa", "Im_GrupoProduto", "No_CheckSum"}

        ' An empty item, as from a trailing comma in "Nm_GrupoProduto,", splits into zero parts
        ' and makes the whole string invalid.
        For Each item As String In NmCampoParaOrdernar.Split(","c)
            Dim partes As String() = item.Trim().Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            ' Three or more words, such as "Nm_GrupoProduto DESC x", fail here. So does any extra
            ' SQL joined to a column name by spaces.
            If partes.Length < 1 OrElse partes.Length > 2 Then Return False
            Dim campo As String = partes(0)
            ' The prefix is compared without regard to case. After it is removed, the remaining
            ' name is matched against campos, also without regard to case.
            If campo.StartsWith("GrupoProduto.", StringComparison.OrdinalIgnoreCase) Then
                campo = campo.Substring("GrupoProduto.".Length)
            End If
            If Array.FindIndex(campos, Function(c) String.Equals(c, campo, StringComparison.OrdinalIgnoreCase)) < 0 Then Return False
            If partes.Length = 2 AndAlso Not (String.Equals(partes(1), "ASC", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(partes(1), "DESC", StringComparison.OrdinalIgnoreCase)) Then Return False
        Next

        Return True

    End Function

    ''' <summary>
    ''' Same columns as _consultarSQLSelect, but with only the code filter and no ordering. Passing
    ''' 0 returns every row. The ByRef argument is never assigned here.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdGrupoProduto As Int32) As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       GrupoProduto.Cd_GrupoProduto,")
        sSQL.AppendLine("       GrupoProduto.Ic_Sincronizado,")
        sSQL.AppendLine("       GrupoProduto.Nm_GrupoProduto,")
        sSQL.AppendLine("       GrupoProduto.Tx_Despesa,")
        sSQL.AppendLine("       GrupoProduto.Tx_Margem,")
        sSQL.AppendLine("       GrupoProduto.Vl_Despesa,")
        sSQL.AppendLine("       GrupoProduto.Im_GrupoProduto,")
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   GrupoProduto")


        Dim FoiAplicadowhere As Boolean
        If CdGrupoProduto <> 0 Then
            If Not FoiAplicadowhere Then
                sSQL.AppendLine("WHERE    ")
                FoiAplicadowhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("GrupoProduto.Cd_GrupoProduto=@CdGrupoProduto")
        End If

        Return sSQL.ToString()

    End Function

    Friend Shared Function _existeSQLSelect(ByRef CdGrupoProduto As Int32) As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       GrupoProduto.Cd_GrupoProduto,")
        sSQL.AppendLine("       GrupoProduto.Ic_Sincronizado,")
        sSQL.AppendLine("       GrupoProduto.Nm_GrupoProduto,")
        sSQL.AppendLine("       GrupoProduto.Tx_Despesa,")
        sSQL.AppendLine("       GrupoProduto.Tx_Margem,")
        sSQL.AppendLine("       GrupoProduto.Vl_Despesa,")
        sSQL.AppendLine("       GrupoProduto.Im_GrupoProduto")
        sSQL.AppendLine("FROM   GrupoProduto")

        Dim FoiAplicadowhere As Boolean
        If CdGrupoProduto <> 0 Then
            If Not FoiAplicadowhere Then
                sSQL.AppendLine("WHERE    ")
                FoiAplicadowhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("GrupoProduto.Cd_GrupoProduto=@CdGrupoProduto")
        End If

        Return sSQL.ToString()

    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) for the row. A change in this value against a No_CheckSum
    ''' read earlier shows that some column of the row changed in between.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdGrupoProduto As Int32) As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   GrupoProduto")


        Dim FoiAplicadowhere As Boolean
        If CdGrupoProduto <> 0 Then
            If Not FoiAplicadowhere Then
                sSQL.AppendLine("WHERE    ")
                FoiAplicadowhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("GrupoProduto.Cd_GrupoProduto=@CdGrupoProduto")
        End If

        Return sSQL.ToString()

    End Function

    ''' <summary>
    ''' Cd_GrupoProduto is not generated by this statement, so the caller must bind it.
    ''' _consultarSQLSelectIdentificador is a shown source of new codes.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("INSERT INTO GrupoProduto")
        sSQL.AppendLine("           (Cd_GrupoProduto")
        sSQL.AppendLine("           ,Ic_Sincronizado")
        sSQL.AppendLine("           ,Nm_GrupoProduto")
        sSQL.AppendLine("           ,Tx_Despesa")
        sSQL.AppendLine("           ,Tx_Margem")
        sSQL.AppendLine("           ,Vl_Despesa")
        sSQL.AppendLine("           ,Im_GrupoProduto)")
        sSQL.AppendLine("VALUES")
        sSQL.AppendLine("           (@Cd_GrupoProduto")
        sSQL.AppendLine("           ,@Ic_Sincronizado")
        sSQL.AppendLine("           ,@Nm_GrupoProduto")
        sSQL.AppendLine("           ,@Tx_Despesa")
        sSQL.AppendLine("           ,@Tx_Margem")
        sSQL.AppendLine("           ,@Vl_Despesa")
        sSQL.AppendLine("           ,@Im_GrupoProduto)")


        Return sSQL.ToString()

    End Function

    Friend Shared Function _consultarSQLUpdate() As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("Update GrupoProduto")
        sSQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sSQL.AppendLine("      ,Nm_GrupoProduto = @Nm_GrupoProduto")
        sSQL.AppendLine("      ,Tx_Despesa = @Tx_Despesa")
        sSQL.AppendLine("      ,Tx_Margem = @Tx_Margem")
        sSQL.AppendLine("      ,Vl_Despesa = @Vl_Despesa")
        sSQL.AppendLine("      ,Im_GrupoProduto = @Im_GrupoProduto")
        sSQL.AppendLine("WHERE  Cd_GrupoProduto = @Cd_GrupoProduto")

        Return sSQL.ToString()

    End Function

    ''' <summary>
    ''' Removes at most the row with the bound code. The CheckSumTabela count is not updated here,
    ''' so _selectUpDateCheckSumDeTabelaPAFSQL has to be run afterwards to keep it in step.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("DELETE ")
        sSQL.AppendLine("FROM   GrupoProduto")
        sSQL.AppendLine("WHERE  Cd_GrupoProduto = @Cd_GrupoProduto")

        Return sSQL.ToString()

    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("Update GrupoProduto")
        sSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        sSQL.AppendLine("      ,Nm_GrupoProduto")
        sSQL.AppendLine("WHERE  Cd_GrupoProduto = @Cd_GrupoProduto")

        Return sSQL.ToString()

    End Function

    ''' <summary>
    ''' Stores the current row count of GrupoProduto in the CheckSumTabela row named 'GrupoProduto'.
    ''' If that row does not exist, the statement updates nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("UPDATE CheckSumTabela")
        sSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM GrupoProduto)")
        sSQL.AppendLine("WHERE  Nm_Tabela = 'GrupoProduto'")

        Return sSQL.ToString()

    End Function

    ''' <summary>
    ''' Returns the live count minus the stored count. Example: stored 10 with 11 rows gives 1, and
    ''' 0 means they agree. If CheckSumTabela has no 'GrupoProduto' row, the subquery is NULL and so
    ''' is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sSQL.AppendLine("                             FROM   CheckSumTabela")
        sSQL.AppendLine("                            WHERE  Nm_Tabela = 'GrupoProduto') As Qt_DiferencaCheckSum")
        sSQL.AppendLine("FROM   GrupoProduto")

        Return sSQL.ToString()

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        sSQL.AppendLine("      ,Nm_GrupoProduto")
        sSQL.AppendLine("WHERE  Cd_GrupoProduto = @Cd_GrupoProduto")

        Return sSQL.ToString()

    End Function

End Class
