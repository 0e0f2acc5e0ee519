' Builds SQL text for the DescontoFidelidadeAdministradoraNotaSaida table and returns it as
' strings; nothing here opens a connection or runs a command. The SELECT builders share one
' pattern: each filter argument that is nonzero adds an equality test, and the first one found
' opens the WHERE clause. The caller must bind parameters whose names match the returned text. The
' SELECT filters use names such as @CdPessoaUsuaria, while INSERT, UPDATE and DELETE use
' underscored names such as @Cd_PessoaUsuaria. INSERT, UPDATE and DELETE identify a row by
' Cd_PessoaUsuaria, Cd_TipoNF and No_Nota together.
Imports BriviLio.Valor.Comum.Util
Imports System.Text

Friend Class DescontoFidelidadeAdministradoraNotaSaidaDALSQL

#Region "Declaracoes"

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim _sql As New StringBuilder
        Return _sql.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdDescontoFidelidadeAdministradora As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal NoNota As Integer = 0) As String
        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       DescontoFidelidadeAdministradoraNotaSaida.Cd_DescontoFidelidadeAdministradora,")
        _sql.AppendLine("       DescontoFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria,")
        _sql.AppendLine("       DescontoFidelidadeAdministradoraNotaSaida.Cd_TipoNF,")
        _sql.AppendLine("       DescontoFidelidadeAdministradoraNotaSaida.No_Nota,")
        ' BINARY_CHECKSUM(*) is computed over every column of the row and returned as No_CheckSum,
        ' so a caller can compare it with a later reading. Different row contents can still give
        ' the same checksum.
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   DescontoFidelidadeAdministradoraNotaSaida")

        ' comParam starts as False, so the first nonzero filter writes "WHERE" and sets it. Each
        ' later filter writes "And" instead, keeping the clause valid however many filters are
        ' present.
        Dim comParam As Boolean
        If CdDescontoFidelidadeAdministradora <> 0 Then
            If Not comParam Then
                _sql.AppendLine("WHERE    ")
                comParam = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("DescontoFidelidadeAdministradoraNotaSaida.Cd_DescontoFidelidadeAdministradora=@CdDescontoFidelidadeAdministradora")
        End If


        If CdPessoaUsuaria <> 0 Then
            If Not comParam Then
                _sql.AppendLine("WHERE    ")
                comParam = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("DescontoFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' Because 0 is the "not given" marker, a Cd_TipoNF of 0 can never be filtered on; passing
        ' it leaves that column unrestricted.
        If CdTipoNF <> 0 Then
            If Not comParam Then
                _sql.AppendLine("WHERE    ")
                comParam = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("DescontoFidelidadeAdministradoraNotaSaida.Cd_TipoNF=@CdTipoNF")
        End If

        If NoNota <> 0 Then
            If Not comParam Then
                _sql.AppendLine("WHERE    ")
                comParam = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("DescontoFidelidadeAdministradoraNotaSaida.No_Nota=@NoNota")
        End If


        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Same SELECT and checksum column as _consultarSQLSelect, but there is no
    ''' Cd_DescontoFidelidadeAdministradora filter; only the three key columns can restrict rows.
    ''' The ByRef arguments are only read, so the caller's variables come back unchanged. If all
    ''' three are 0, no WHERE is written and every row is returned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As String
        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       DescontoFidelidadeAdministradoraNotaSaida.Cd_DescontoFidelidadeAdministradora,")
        _sql.AppendLine("       DescontoFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria,")
        _sql.AppendLine("       DescontoFidelidadeAdministradoraNotaSaida.Cd_TipoNF,")
        _sql.AppendLine("       DescontoFidelidadeAdministradoraNotaSaida.No_Nota,")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   DescontoFidelidadeAdministradoraNotaSaida")

        Dim comParam As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not comParam Then
                _sql.AppendLine("WHERE    ")
                comParam = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("DescontoFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdTipoNF <> 0 Then
            If Not comParam Then
                _sql.AppendLine("WHERE    ")
                comParam = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("DescontoFidelidadeAdministradoraNotaSaida.Cd_TipoNF=@CdTipoNF")
        End If

        If NoNota <> 0 Then
            If Not comParam Then
                _sql.AppendLine("WHERE    ")
                comParam = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("DescontoFidelidadeAdministradoraNotaSaida.No_Nota=@NoNota")
        End If

        Return _sql.ToString
    End Function

    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As String
        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       DescontoFidelidadeAdministradoraNotaSaida.Cd_DescontoFidelidadeAdministradora,")
        _sql.AppendLine("       DescontoFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria,")
        _sql.AppendLine("       DescontoFidelidadeAdministradoraNotaSaida.Cd_TipoNF,")
        _sql.AppendLine("       DescontoFidelidadeAdministradoraNotaSaida.No_Nota")
        _sql.AppendLine("FROM   DescontoFidelidadeAdministradoraNotaSaida")

        Dim comParam As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not comParam Then
                _sql.AppendLine("WHERE    ")
                comParam = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("DescontoFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdTipoNF <> 0 Then
            If Not comParam Then
                _sql.AppendLine("WHERE    ")
                comParam = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("DescontoFidelidadeAdministradoraNotaSaida.Cd_TipoNF=@CdTipoNF")
        End If

        If NoNota <> 0 Then
            If Not comParam Then
                _sql.AppendLine("WHERE    ")
                comParam = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("DescontoFidelidadeAdministradoraNotaSaida.No_Nota=@NoNota")
        End If

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the No_CheckSum column for the rows matched by the nonzero key arguments. A
    ''' caller can compare this value with one read earlier through _consultarSQLSelect or
    ''' _obterSQLSelect, since both compute it the same way.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As String
        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   DescontoFidelidadeAdministradoraNotaSaida")

        Dim comParam As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not comParam Then
                _sql.AppendLine("WHERE    ")
                comParam = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("DescontoFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdTipoNF <> 0 Then
            If Not comParam Then
                _sql.AppendLine("WHERE    ")
                comParam = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("DescontoFidelidadeAdministradoraNotaSaida.Cd_TipoNF=@CdTipoNF")
        End If

        If NoNota <> 0 Then
            If Not comParam Then
                _sql.AppendLine("WHERE    ")
                comParam = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("DescontoFidelidadeAdministradoraNotaSaida.No_Nota=@NoNota")
        End If

        Return _sql.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("INSERT INTO DescontoFidelidadeAdministradoraNotaSaida")
        _sql.AppendLine("           (Cd_DescontoFidelidadeAdministradora")
        _sql.AppendLine("           ,Cd_PessoaUsuaria")
        _sql.AppendLine("           ,Cd_TipoNF")
        _sql.AppendLine("           ,No_Nota)")
        _sql.AppendLine("VALUES")
        _sql.AppendLine("           (@Cd_DescontoFidelidadeAdministradora")
        _sql.AppendLine("           ,@Cd_PessoaUsuaria")
        _sql.AppendLine("           ,@Cd_TipoNF")
        _sql.AppendLine("           ,@No_Nota)")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Changes only Cd_DescontoFidelidadeAdministradora. The row is found by the three-column key,
    ''' so the key columns themselves cannot be changed through this statement. If no row matches
    ''' the key, the statement updates nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("Update DescontoFidelidadeAdministradoraNotaSaida")

        _sql.AppendLine("SET    Cd_DescontoFidelidadeAdministradora = @Cd_DescontoFidelidadeAdministradora")

        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        _sql.AppendLine("       And No_Nota = @No_Nota")

        Return _sql.ToString

    End Function

    Friend Shared Function _consultarSQLDelete() As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("DELETE ")
        _sql.AppendLine("FROM   DescontoFidelidadeAdministradoraNotaSaida")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        _sql.AppendLine("       And No_Nota = @No_Nota")

        Return _sql.ToString
    End Function

#End Region

End Class
