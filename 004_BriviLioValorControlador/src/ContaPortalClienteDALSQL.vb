' Builds the T-SQL command texts for the ContaPortalCliente table as plain strings. Nothing here
' opens a connection or binds values, so whoever runs a text must bind a parameter for each @name
' in it. The next-identifier query pairs with the insert, which takes its key from the caller. The
' full reads and the checksum-only read compute No_CheckSum the same way, so their values can be
' compared.
Imports System.Text

Friend Class ContaPortalClienteDALSQL
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder
        ' Yields the current maximum key plus one. IsNull turns the NULL Max of an empty table
        ' into 0, so the first row gets 1, and a highest key of 41 yields 42.
        sql.AppendLine("Select IsNull(Max(IdContaPortalCliente),0) + 1 ")
        sql.AppendLine("From   ContaPortalCliente")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' An argument left at its default (0, or an empty or blank string) adds no condition. The
    ''' others are joined with And in the order listed, with sqlWhere making only the first one
    ''' follow WHERE. With no arguments set, the text has no WHERE and returns all rows.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal IdContaPortalCliente As Int32 = 0, Optional ByVal CdClienteNoPosto As Int32 = 0, Optional ByVal DsContaPortalCliente As String = "", Optional ByVal IdConexao As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ContaPortalCliente.IdContaPortalCliente,")
        sql.AppendLine("       ContaPortalCliente.CdClienteNoPosto,")
        sql.AppendLine("       ContaPortalCliente.DsContaPortalCliente,")
        sql.AppendLine("       ContaPortalCliente.IdConexao,")
        sql.AppendLine("       ContaPortalCliente.CdPessoaUsuaria,")
        ' BINARY_CHECKSUM(*) covers every stored column of the row, not only the ones listed
        ' above.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        sql.AppendLine("FROM   ContaPortalCliente")
        Dim sqlWhere As Boolean
        If IdContaPortalCliente <> 0 Then
            If Not sqlWhere Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaPortalCliente.IdContaPortalCliente=@IdContaPortalCliente")
        End If
        If CdClienteNoPosto <> 0 Then
            If Not sqlWhere Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaPortalCliente.CdClienteNoPosto=@CdClienteNoPosto")
        End If
        ' Trim is called on the argument, so it must not be Nothing, and a string of spaces counts
        ' as absent.
        If DsContaPortalCliente.Trim <> "" Then
            If Not sqlWhere Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' The column is upper-cased, and no wildcard is added here. The bound value must carry
            ' any % it needs, and a match is only assured when that value is in upper case.
            sql.AppendLine("Upper(ContaPortalCliente.DsContaPortalCliente) Like @DsContaPortalCliente")
        End If
        If IdConexao <> 0 Then
            If Not sqlWhere Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaPortalCliente.IdConexao=@IdConexao")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not sqlWhere Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaPortalCliente.CdPessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Same columns and checksum as the filtered read, keyed by IdContaPortalCliente alone. A key
    ''' of 0 adds no WHERE and returns every row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef IdContaPortalCliente As Int32) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ContaPortalCliente.IdContaPortalCliente,")
        sql.AppendLine("       ContaPortalCliente.CdClienteNoPosto,")
        sql.AppendLine("       ContaPortalCliente.DsContaPortalCliente,")
        sql.AppendLine("       ContaPortalCliente.IdConexao,")
        sql.AppendLine("       ContaPortalCliente.CdPessoaUsuaria,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        sql.AppendLine("FROM   ContaPortalCliente")
        Dim sqlWhere As Boolean
        If IdContaPortalCliente <> 0 Then
            If Not sqlWhere Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaPortalCliente.IdContaPortalCliente=@IdContaPortalCliente")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Same key filter and columns, but without No_CheckSum.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef IdContaPortalCliente As Int32) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ContaPortalCliente.IdContaPortalCliente,")
        sql.AppendLine("       ContaPortalCliente.CdClienteNoPosto,")
        sql.AppendLine("       ContaPortalCliente.DsContaPortalCliente,")
        sql.AppendLine("       ContaPortalCliente.IdConexao,")
        sql.AppendLine("       ContaPortalCliente.CdPessoaUsuaria")

        sql.AppendLine("FROM   ContaPortalCliente")
        Dim sqlWhere As Boolean
        If IdContaPortalCliente <> 0 Then
            If Not sqlWhere Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaPortalCliente.IdContaPortalCliente=@IdContaPortalCliente")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum, with the same expression as the full reads so the values are
    ''' comparable. It returns no row when the key is not found.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdContaPortalCliente As Int32) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        sql.AppendLine("FROM   ContaPortalCliente")
        Dim sqlWhere As Boolean
        If IdContaPortalCliente <> 0 Then
            If Not sqlWhere Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ContaPortalCliente.IdContaPortalCliente=@IdContaPortalCliente")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Every column, the key included, is a parameter, so all five must be bound.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder
        sql.AppendLine("INSERT INTO ContaPortalCliente")
        sql.AppendLine("           (IdContaPortalCliente")
        sql.AppendLine("           ,CdClienteNoPosto")
        sql.AppendLine("           ,DsContaPortalCliente")
        sql.AppendLine("           ,IdConexao")
        sql.AppendLine("           ,CdPessoaUsuaria)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@IdContaPortalCliente")
        sql.AppendLine("           ,@CdClienteNoPosto")
        sql.AppendLine("           ,@DsContaPortalCliente")
        sql.AppendLine("           ,@IdConexao")
        sql.AppendLine("           ,@CdPessoaUsuaria)")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' The key appears only in the WHERE, so it never changes, and an unmatched key updates zero
    ''' rows.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Update ContaPortalCliente")
        sql.AppendLine("SET    CdClienteNoPosto = @CdClienteNoPosto")
        sql.AppendLine("      ,DsContaPortalCliente = @DsContaPortalCliente")
        sql.AppendLine("      ,IdConexao = @IdConexao")
        sql.AppendLine("      ,CdPessoaUsuaria =@CdPessoaUsuaria")
        sql.AppendLine("WHERE  IdContaPortalCliente = @IdContaPortalCliente")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Deletes at most the one row with that key.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ContaPortalCliente")

        sql.AppendLine("WHERE  IdContaPortalCliente = @IdContaPortalCliente")
        Return sql.ToString
    End Function

End Class
