' Builds, as plain strings, the SQL Server statements for the CondicaoDeUsoCorrecaoCte table,
' whose rows are identified by the pair Cd_CondecaoDeUsoCorrecaoCte and Cd_PessoaUsuaria. Shared
' functions return a filtered list select, a single-row select, an existence select, a
' checksum-only select, and insert, update and delete text. The selects add a WHERE condition for
' each nonzero key, joined by And, and use placeholders without underscores. The write statements
' always require both keys and use underscore placeholders. The caller executes the text and must
' add a parameter for every placeholder that appears.
Imports System.Data.SqlClient
Imports System.Text
Imports BriviLio.Valor.Comum.CondicaoDeUsoCorrecaoCteDAL

''' <summary>
''' Holds no fields; every function builds its own StringBuilder, so no call depends on another
''' having run first.
''' </summary>
Friend Class CondicaoDeUsoCorrecaoCteDALSQL

#Region "MSSql Sintaxe SQL"

#Region "Consultar*"
    ''' <summary>
    ''' No text is appended to the builder before it is returned, so this yields no statement.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim _consultaSQL As New StringBuilder()

        Return _consultaSQL.ToString

    End Function

    ''' <summary>
    ''' Traced outputs: with (0, 0) the text stops at FROM and lists every row. With (3, 0) one
    ''' WHERE line and the Cd_CondecaoDeUsoCorrecaoCte filter follow. With (0, 9) the WHERE line is
    ''' followed by the Cd_PessoaUsuaria filter alone. With (3, 9) the first filter comes after
    ''' WHERE and the second after And. Only placeholders enter the text, never the numbers
    ''' themselves.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdCondecaoDeUsoCorrecaoCte As Integer = 0, Optional CdPessoaUsuaria As Integer = 0) As String

        Dim _consultaSQL As New StringBuilder()

        '#Objetivo: Sintaxe SQL para preencher todos os campos.

        _consultaSQL.AppendLine("SELECT ")
        _consultaSQL.AppendLine("       CondicaoDeUsoCorrecaoCte.Cd_CondecaoDeUsoCorrecaoCte,")
        _consultaSQL.AppendLine("       CondicaoDeUsoCorrecaoCte.Cd_PessoaUsuaria,")
        _consultaSQL.AppendLine("       CondicaoDeUsoCorrecaoCte.Ds_CondicaoDeUsoCorrecaoCte,")
        _consultaSQL.AppendLine("       CondicaoDeUsoCorrecaoCte.Ic_Sincronizado,")
        _consultaSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _consultaSQL.AppendLine("FROM   CondicaoDeUsoCorrecaoCte")
        ' prefixoWhere tracks whether WHERE has been written. It starts False and turns True at
        ' the first filter, so later filters are prefixed with And.
        Dim prefixoWhere As Boolean
        If CdCondecaoDeUsoCorrecaoCte <> 0 Then
            If Not (prefixoWhere) Then
                _consultaSQL.AppendLine("WHERE    ")
                prefixoWhere = True
            Else
                _consultaSQL.AppendLine("         And ")
            End If
            ' The select placeholders drop the underscore (@CdCondecaoDeUsoCorrecaoCte), while
            ' insert, update and delete use @Cd_CondecaoDeUsoCorrecaoCte. The parameter names must
            ' match the statement actually run.
            _consultaSQL.AppendLine("CondicaoDeUsoCorrecaoCte.Cd_CondecaoDeUsoCorrecaoCte=@CdCondecaoDeUsoCorrecaoCte")
        End If
        ' Tested after the first key, so when both keys are nonzero this filter goes down the And
        ' branch, and when it is the only nonzero key it takes the WHERE branch.
        If CdPessoaUsuaria <> 0 Then
            If Not (prefixoWhere) Then
                _consultaSQL.AppendLine("WHERE    ")
                prefixoWhere = True
            Else
                _consultaSQL.AppendLine("         And ")
            End If
            _consultaSQL.AppendLine("CondicaoDeUsoCorrecaoCte.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return _consultaSQL.ToString

    End Function
#End Region

#Region "Obter*"
    ''' <summary>
    ''' Produces the same text as the list select. Both keys are ByRef but only read, so a single
    ''' row is guaranteed only when both are nonzero.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdCondecaoDeUsoCorrecaoCte As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim _consultaSQL As New StringBuilder()

        '#Objetivo: Sintaxe SQL para preencher um objeto.
        _consultaSQL.AppendLine("SELECT ")
        _consultaSQL.AppendLine("       CondicaoDeUsoCorrecaoCte.Cd_CondecaoDeUsoCorrecaoCte,")
        _consultaSQL.AppendLine("       CondicaoDeUsoCorrecaoCte.Cd_PessoaUsuaria,")
        _consultaSQL.AppendLine("       CondicaoDeUsoCorrecaoCte.Ds_CondicaoDeUsoCorrecaoCte,")
        _consultaSQL.AppendLine("       CondicaoDeUsoCorrecaoCte.Ic_Sincronizado,")
        _consultaSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _consultaSQL.AppendLine("FROM   CondicaoDeUsoCorrecaoCte")
        Dim prefixoWhere As Boolean
        If CdCondecaoDeUsoCorrecaoCte <> 0 Then
            If Not (prefixoWhere) Then
                _consultaSQL.AppendLine("WHERE    ")
                prefixoWhere = True
            Else
                _consultaSQL.AppendLine("         And ")
            End If
            _consultaSQL.AppendLine("CondicaoDeUsoCorrecaoCte.Cd_CondecaoDeUsoCorrecaoCte=@CdCondecaoDeUsoCorrecaoCte")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not (prefixoWhere) Then
                _consultaSQL.AppendLine("WHERE    ")
                prefixoWhere = True
            Else
                _consultaSQL.AppendLine("         And ")
            End If
            _consultaSQL.AppendLine("CondicaoDeUsoCorrecaoCte.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return _consultaSQL.ToString

    End Function
#End Region

#Region "Existe*"
    ''' <summary>
    ''' Returns the data columns without the checksum. If one key is zero, only the other key
    ''' filters, so more than one row can come back for the same call.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCondecaoDeUsoCorrecaoCte As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim _consultaSQL As New StringBuilder()

        '#Objetivo: Consulta que verifica se o objeto existe.
        _consultaSQL.AppendLine("SELECT ")
        _consultaSQL.AppendLine("       CondicaoDeUsoCorrecaoCte.Cd_CondecaoDeUsoCorrecaoCte,")
        _consultaSQL.AppendLine("       CondicaoDeUsoCorrecaoCte.Cd_PessoaUsuaria,")
        _consultaSQL.AppendLine("       CondicaoDeUsoCorrecaoCte.Ds_CondicaoDeUsoCorrecaoCte,")
        _consultaSQL.AppendLine("       CondicaoDeUsoCorrecaoCte.Ic_Sincronizado")
        _consultaSQL.AppendLine("FROM   CondicaoDeUsoCorrecaoCte")
        Dim prefixoWhere As Boolean
        If CdCondecaoDeUsoCorrecaoCte <> 0 Then
            If Not (prefixoWhere) Then
                _consultaSQL.AppendLine("WHERE    ")
                prefixoWhere = True
            Else
                _consultaSQL.AppendLine("         And ")
            End If
            _consultaSQL.AppendLine("CondicaoDeUsoCorrecaoCte.Cd_CondecaoDeUsoCorrecaoCte=@CdCondecaoDeUsoCorrecaoCte")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not (prefixoWhere) Then
                _consultaSQL.AppendLine("WHERE    ")
                prefixoWhere = True
            Else
                _consultaSQL.AppendLine("         And ")
            End If
            _consultaSQL.AppendLine("CondicaoDeUsoCorrecaoCte.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return _consultaSQL.ToString

    End Function
#End Region

#Region "ObterNoCheckSum*"
    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) for the selected rows, letting a caller compare a stored
    ''' checksum against the current row without reloading its fields.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCondecaoDeUsoCorrecaoCte As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim _consultaSQL As New StringBuilder()

        '#Objetivo: Consulta que obtêm o número de checksum gerado no SqlServer.
        _consultaSQL.AppendLine("SELECT ")
        _consultaSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _consultaSQL.AppendLine("FROM   CondicaoDeUsoCorrecaoCte")
        Dim prefixoWhere As Boolean
        If CdCondecaoDeUsoCorrecaoCte <> 0 Then
            If Not (prefixoWhere) Then
                _consultaSQL.AppendLine("WHERE    ")
                prefixoWhere = True
            Else
                _consultaSQL.AppendLine("         And ")
            End If
            _consultaSQL.AppendLine("CondicaoDeUsoCorrecaoCte.Cd_CondecaoDeUsoCorrecaoCte=@CdCondecaoDeUsoCorrecaoCte")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not (prefixoWhere) Then
                _consultaSQL.AppendLine("WHERE    ")
                prefixoWhere = True
            Else
                _consultaSQL.AppendLine("         And ")
            End If
            _consultaSQL.AppendLine("CondicaoDeUsoCorrecaoCte.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return _consultaSQL.ToString

    End Function
#End Region

#Region "Inserir*"
    ''' <summary>
    ''' Writes all four columns, including both keys, so the caller provides the full identifying
    ''' pair in the parameters.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim _consultaSQL As New StringBuilder()

        _consultaSQL.AppendLine("INSERT INTO CondicaoDeUsoCorrecaoCte")
        _consultaSQL.AppendLine("           (Cd_CondecaoDeUsoCorrecaoCte")
        _consultaSQL.AppendLine("           ,Cd_PessoaUsuaria")
        _consultaSQL.AppendLine("           ,Ds_CondicaoDeUsoCorrecaoCte")
        _consultaSQL.AppendLine("           ,Ic_Sincronizado)")
        _consultaSQL.AppendLine("VALUES")
        _consultaSQL.AppendLine("           (@Cd_CondecaoDeUsoCorrecaoCte")
        _consultaSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        _consultaSQL.AppendLine("           ,@Ds_CondicaoDeUsoCorrecaoCte")
        _consultaSQL.AppendLine("           ,@Ic_Sincronizado)")

        Return _consultaSQL.ToString

    End Function

#End Region

#Region "Atualizar*"
    ''' <summary>
    ''' Only the description and Ic_Sincronizado change. Both keys stay in the WHERE clause joined
    ''' by And, so a row matches only when the pair matches, and a pair with no row updates nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim _consultaSQL As New StringBuilder()

        _consultaSQL.AppendLine("Update CondicaoDeUsoCorrecaoCte")
        _consultaSQL.AppendLine("SET    Ds_CondicaoDeUsoCorrecaoCte = @Ds_CondicaoDeUsoCorrecaoCte")
        _consultaSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _consultaSQL.AppendLine("WHERE  Cd_CondecaoDeUsoCorrecaoCte = @Cd_CondecaoDeUsoCorrecaoCte")
        _consultaSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return _consultaSQL.ToString

    End Function
#End Region

#Region "Excluir*"
    ''' <summary>
    ''' Both keys are always required here, unlike the selects, so one key alone cannot remove
    ''' several rows through this text.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim _consultaSQL As New StringBuilder()

        _consultaSQL.AppendLine("DELETE ")
        _consultaSQL.AppendLine("FROM   CondicaoDeUsoCorrecaoCte")
        _consultaSQL.AppendLine("WHERE  Cd_CondecaoDeUsoCorrecaoCte = @Cd_CondecaoDeUsoCorrecaoCte")
        _consultaSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return _consultaSQL.ToString

    End Function
#End Region

#End Region

End Class
