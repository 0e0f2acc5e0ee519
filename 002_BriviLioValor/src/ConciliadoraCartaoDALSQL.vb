' Builds, as plain strings, the SQL Server statements for the ConciliadoraCartao table. They cover
' a filtered list select, a single-row select, an existence select, a checksum-only select, and
' insert, update and delete. Every function is Shared and only assembles text line by line in a
' StringBuilder; nothing here opens a connection or binds values, so the caller runs each string
' and adds the named parameters it contains. The four selects share one pattern: a zero key leaves
' the WHERE clause out, and a nonzero key adds a filter on @CdConciliadoraCartao.
Imports System.Text
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.ConciliadoraCartaoDAL

''' <summary>
''' Holds no state; each function returns a newly built string, so the functions can be called in
''' any order.
''' </summary>
Friend Class ConciliadoraCartaoDALSQL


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
    ''' Returns the key, the name and a BINARY_CHECKSUM(*) value per row, which a caller can compare
    ''' with a later read to see whether a row changed. With the default 0 the text ends at FROM and
    ''' every row is returned. With 7, a WHERE line and the key filter follow, and the number 7
    ''' never enters the text; only the placeholder does.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdConciliadoraCartao As Integer = 0) As String

        Dim _consultaSQL As New StringBuilder()

        '#Objetivo: Sintaxe SQL para preencher todos os campos.

        _consultaSQL.AppendLine("SELECT ")
        _consultaSQL.AppendLine("       ConciliadoraCartao.Cd_ConciliadoraCartao,")
        _consultaSQL.AppendLine("       ConciliadoraCartao.Nm_ConciliadoraCartao,")
        _consultaSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _consultaSQL.AppendLine("FROM   ConciliadoraCartao")
        ' prefixoWhere starts False, so the first filter written opens with WHERE. With a single
        ' possible filter, the And branch is never reached.
        Dim prefixoWhere As Boolean
        If CdConciliadoraCartao <> 0 Then
            If Not (prefixoWhere) Then
                _consultaSQL.AppendLine("WHERE    ")
                prefixoWhere = True
            Else
                _consultaSQL.AppendLine("         And ")
            End If
            ' The placeholder is @CdConciliadoraCartao without an underscore, unlike
            ' @Cd_ConciliadoraCartao in the write statements. A parameter under this exact name
            ' must be added whenever the key is nonzero.
            _consultaSQL.AppendLine("ConciliadoraCartao.Cd_ConciliadoraCartao=@CdConciliadoraCartao")
        End If

        Return _consultaSQL.ToString

    End Function
#End Region
#Region "Obter*"
    ''' <summary>
    ''' Produces the same text as the list select. The key is passed ByRef but only read, and a zero
    ''' key still yields the unfiltered statement over all rows.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdConciliadoraCartao As Integer) As String

        Dim _consultaSQL As New StringBuilder()

        '#Objetivo: Sintaxe SQL para preencher um objeto.
        _consultaSQL.AppendLine("SELECT ")
        _consultaSQL.AppendLine("       ConciliadoraCartao.Cd_ConciliadoraCartao,")
        _consultaSQL.AppendLine("       ConciliadoraCartao.Nm_ConciliadoraCartao,")
        _consultaSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _consultaSQL.AppendLine("FROM   ConciliadoraCartao")
        Dim prefixoWhere As Boolean
        If CdConciliadoraCartao <> 0 Then
            If Not (prefixoWhere) Then
                _consultaSQL.AppendLine("WHERE    ")
                prefixoWhere = True
            Else
                _consultaSQL.AppendLine("         And ")
            End If
            _consultaSQL.AppendLine("ConciliadoraCartao.Cd_ConciliadoraCartao=@CdConciliadoraCartao")
        End If

        Return _consultaSQL.ToString

    End Function
#End Region
#Region "Existe*"
    ''' <summary>
    ''' Returns the key and name without a checksum column; a caller can take any returned row as
    ''' proof that the key exists.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdConciliadoraCartao As Integer) As String

        Dim _consultaSQL As New StringBuilder()

        '#Objetivo: Consulta que verifica se o objeto existe.
        _consultaSQL.AppendLine("SELECT ")
        _consultaSQL.AppendLine("       ConciliadoraCartao.Cd_ConciliadoraCartao,")
        _consultaSQL.AppendLine("       ConciliadoraCartao.Nm_ConciliadoraCartao")
        _consultaSQL.AppendLine("FROM   ConciliadoraCartao")
        Dim prefixoWhere As Boolean
        If CdConciliadoraCartao <> 0 Then
            If Not (prefixoWhere) Then
                _consultaSQL.AppendLine("WHERE    ")
                prefixoWhere = True
            Else
                _consultaSQL.AppendLine("         And ")
            End If
            _consultaSQL.AppendLine("ConciliadoraCartao.Cd_ConciliadoraCartao=@CdConciliadoraCartao")
        End If

        Return _consultaSQL.ToString

    End Function
#End Region
#Region "ObterNoCheckSum*"
    ''' <summary>
    ''' Returns only the checksum column, so a row's state can be rechecked without reading its
    ''' fields. With a zero key, one checksum per table row comes back.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdConciliadoraCartao As Integer) As String

        Dim _consultaSQL As New StringBuilder()

        '#Objetivo: Consulta que obtêm o número de checksum gerado no SqlServer.
        _consultaSQL.AppendLine("SELECT ")
        _consultaSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _consultaSQL.AppendLine("FROM   ConciliadoraCartao")
        Dim prefixoWhere As Boolean
        If CdConciliadoraCartao <> 0 Then
            If Not (prefixoWhere) Then
                _consultaSQL.AppendLine("WHERE    ")
                prefixoWhere = True
            Else
                _consultaSQL.AppendLine("         And ")
            End If
            _consultaSQL.AppendLine("ConciliadoraCartao.Cd_ConciliadoraCartao=@CdConciliadoraCartao")
        End If

        Return _consultaSQL.ToString

    End Function
#End Region
#Region "Inserir*"
    Friend Shared Function _consultarSQLInsert() As String

        Dim _consultaSQL As New StringBuilder()

        _consultaSQL.AppendLine("INSERT INTO ConciliadoraCartao")
        _consultaSQL.AppendLine("           (Cd_ConciliadoraCartao")
        _consultaSQL.AppendLine("           ,Nm_ConciliadoraCartao)")
        _consultaSQL.AppendLine("VALUES")
        _consultaSQL.AppendLine("           (@Cd_ConciliadoraCartao")
        _consultaSQL.AppendLine("           ,@Nm_ConciliadoraCartao)")

        Return _consultaSQL.ToString

    End Function

#End Region
#Region "Atualizar*"
    ''' <summary>
    ''' Changes only the name and leaves the key as the row selector. A key with no matching row
    ''' updates nothing and raises no error from this text.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim _consultaSQL As New StringBuilder()

        _consultaSQL.AppendLine("Update ConciliadoraCartao")
        _consultaSQL.AppendLine("SET    Nm_ConciliadoraCartao = @Nm_ConciliadoraCartao")
        _consultaSQL.AppendLine("WHERE  Cd_ConciliadoraCartao = @Cd_ConciliadoraCartao")

        Return _consultaSQL.ToString

    End Function
#End Region
#Region "Excluir*"
    Friend Shared Function _consultarSQLDelete() As String

        Dim _consultaSQL As New StringBuilder()

        _consultaSQL.AppendLine("DELETE ")
        _consultaSQL.AppendLine("FROM   ConciliadoraCartao")
        _consultaSQL.AppendLine("WHERE  Cd_ConciliadoraCartao = @Cd_ConciliadoraCartao")

        Return _consultaSQL.ToString

    End Function
#End Region

#End Region

End Class
