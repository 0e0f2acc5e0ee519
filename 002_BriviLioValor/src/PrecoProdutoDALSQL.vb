' Builds the SQL Server command texts for the PrecoProduto table, which holds one price row per
' Cd_PessoaUsuaria and Cd_Produto pair. The texts are returned as strings for the caller to
' execute with bound parameters. The select builders write a WHERE condition only for arguments
' that differ from their defaults and join conditions with And. Insert, update and delete use the
' two-part key with parameters named with underscores.
Imports System.Text

Friend Class PrecoProdutoDALSQL

    ''' <summary>
    ''' Returns an empty string and reads no key from SequenciadorGeral, so the caller supplies both
    ''' key parts through the insert parameters.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQL As New StringBuilder()

        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Defaults mean no filter: 0 for the codes, and Nothing for the date, which in VB is
    ''' Date.MinValue, the value tested below. With every argument at its default, no WHERE is
    ''' written and the whole table is returned.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdUsuarioUltimaEdicao As Integer = 0, Optional ByVal DtUltimaEdicao As Date = Nothing) As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       PrecoProduto.Cd_PessoaUsuaria,")
        SQL.AppendLine("       PrecoProduto.Cd_Produto,")
        SQL.AppendLine("       PrecoProduto.Cd_UsuarioUltimaEdicao,")
        SQL.AppendLine("       PrecoProduto.Dt_UltimaEdicao,")
        SQL.AppendLine("       PrecoProduto.Vl_Preco,")
        ' The checksum covers every PrecoProduto column with no join, matching what
        ' _obterNoCheckSumSQLSelect computes.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   PrecoProduto")

        ' The first included filter writes WHERE and later ones write And. For example, CdProduto
        ' 7 with a date set gives WHERE PrecoProduto.Cd_Produto=@CdProduto And
        ' PrecoProduto.Dt_UltimaEdicao=@DtUltimaEdicao, and both parameters must then be bound.
        Dim ClausulaWhere As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("PrecoProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If CdProduto <> 0 Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("PrecoProduto.Cd_Produto=@CdProduto")

        End If

        If CdUsuarioUltimaEdicao <> 0 Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("PrecoProduto.Cd_UsuarioUltimaEdicao=@CdUsuarioUltimaEdicao")

        End If

        If DtUltimaEdicao <> Date.MinValue Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            ' This is an equality test, so if the column holds a time of day, the bound value has
            ' to match that time exactly.
            SQL.AppendLine("PrecoProduto.Dt_UltimaEdicao=@DtUltimaEdicao")

        End If

        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Uses the same columns and checksum as _consultarSQLSelect, filtered by the key pair. The
    ''' ByRef arguments are only read, and an argument of 0 drops its part of the filter.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       PrecoProduto.Cd_PessoaUsuaria,")
        SQL.AppendLine("       PrecoProduto.Cd_Produto,")
        SQL.AppendLine("       PrecoProduto.Cd_UsuarioUltimaEdicao,")
        SQL.AppendLine("       PrecoProduto.Dt_UltimaEdicao,")
        SQL.AppendLine("       PrecoProduto.Vl_Preco,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   PrecoProduto")

        Dim ClausulaWhere As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("PrecoProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If CdProduto <> 0 Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("PrecoProduto.Cd_Produto=@CdProduto")

        End If


        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Uses the same filters as _obterSQLSelect but returns no checksum column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       PrecoProduto.Cd_PessoaUsuaria,")
        SQL.AppendLine("       PrecoProduto.Cd_Produto,")
        SQL.AppendLine("       PrecoProduto.Cd_UsuarioUltimaEdicao,")
        SQL.AppendLine("       PrecoProduto.Dt_UltimaEdicao,")
        SQL.AppendLine("       PrecoProduto.Vl_Preco")
        SQL.AppendLine("FROM   PrecoProduto")

        Dim ClausulaWhere As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("PrecoProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If CdProduto <> 0 Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("PrecoProduto.Cd_Produto=@CdProduto")

        End If

        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*). A value that differs from a No_CheckSum read earlier shows
    ''' the row was edited in between.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   PrecoProduto")

        Dim ClausulaWhere As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("PrecoProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If CdProduto <> 0 Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("PrecoProduto.Cd_Produto=@CdProduto")

        End If


        Return SQL.ToString()

    End Function


    ''' <summary>
    ''' The caller supplies Cd_UsuarioUltimaEdicao and Dt_UltimaEdicao, because nothing in this
    ''' statement fills them on the server.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("INSERT INTO PrecoProduto")
        SQL.AppendLine("           (Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_Produto")
        SQL.AppendLine("           ,Cd_UsuarioUltimaEdicao")
        SQL.AppendLine("           ,Dt_UltimaEdicao")
        SQL.AppendLine("           ,Vl_Preco)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Cd_Produto")
        SQL.AppendLine("           ,@Cd_UsuarioUltimaEdicao")
        SQL.AppendLine("           ,@Dt_UltimaEdicao")
        SQL.AppendLine("           ,@Vl_Preco)")


        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Only the editor, the edit date and the price change. The key pair stays fixed, so moving a
    ''' price to another product takes a delete and an insert.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("Update PrecoProduto")
        SQL.AppendLine("SET    Cd_UsuarioUltimaEdicao = @Cd_UsuarioUltimaEdicao")
        SQL.AppendLine("      ,Dt_UltimaEdicao = @Dt_UltimaEdicao")
        SQL.AppendLine("      ,Vl_Preco = @Vl_Preco")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_Produto = @Cd_Produto")

        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Both key parameters always appear in the text, so both must be bound even when one of them
    ''' is 0.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   PrecoProduto")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_Produto = @Cd_Produto")


        Return SQL.ToString()

    End Function


End Class
