' Builds the SQL text for reading and writing ItemProduzido rows. Each shared function returns a
' string with named parameters, which the caller must bind and execute. The four select builders
' follow one pattern: a fixed column list, then optional equality filters that are added only for
' non-zero keys, with a flag that makes the first one WHERE and later ones And. The select
' builders use parameter names without underscores, such as @CdProduto, while the insert, update
' and delete builders use @Cd_Produto, so callers bind different names per statement kind. No
' function here opens a connection or keeps state between calls.
Imports System.Text
Imports System.Data.SqlClient

Friend Class ItemProduzidoDALSQL

#Region "Consultar SQL de Consultar"

#Region "Sub Rotinas de Apoio"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQL As New StringBuilder

        Return SQL.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(
        Optional ByVal CdPessoaUsuaria As Integer = Nothing,
        Optional ByVal CdProducaoProduto As Integer = Nothing,
        Optional ByVal CdProduto As Integer = Nothing
        ) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")

        SQL.AppendLine("       ItemProduzido.Cd_Kardex,")
        SQL.AppendLine("       ItemProduzido.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ItemProduzido.Cd_ProducaoProduto,")
        SQL.AppendLine("       ItemProduzido.Cd_Produto,")
        SQL.AppendLine("       ItemProduzido.Ic_Sincronizado,")
        SQL.AppendLine("       ItemProduzido.Qt_Unidade,")
        SQL.AppendLine("       Produto.Nm_Produto,")

        ' BINARY_CHECKSUM(*) hashes every column of the joined row into No_CheckSum, so a later
        ' read gives a different value when those columns change. Equal checksums do not prove
        ' equal rows, because collisions are possible.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ItemProduzido")
        ' The INNER JOIN drops any ItemProduzido row whose Cd_Produto has no matching Produto row,
        ' and it supplies Nm_Produto.
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = ItemProduzido.Cd_Produto")

        ' Starts False, so the first filter that applies writes WHERE and sets it, and every later
        ' filter writes And instead. The filters can therefore be enabled in any combination
        ' without malformed SQL.
        Dim InicioWhere As Boolean

        ' In Visual Basic an Integer compared with Nothing is compared with 0, so this branch runs
        ' for any non-zero value, negatives included.
        If Not CdPessoaUsuaria = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemProduzido.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If Not CdProducaoProduto = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemProduzido.Cd_ProducaoProduto=@CdProducaoProduto")
        End If

        If Not CdProduto = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemProduzido.Cd_Produto=@CdProduto")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but all three keys must be passed. The ByRef
    ''' arguments are only read, never assigned. Zero-valued keys still drop their filters.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer, ByRef CdProduto As Integer) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")

        SQL.AppendLine("       ItemProduzido.Cd_Kardex,")
        SQL.AppendLine("       ItemProduzido.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ItemProduzido.Cd_ProducaoProduto,")
        SQL.AppendLine("       ItemProduzido.Cd_Produto,")
        SQL.AppendLine("       ItemProduzido.Ic_Sincronizado,")
        SQL.AppendLine("       ItemProduzido.Qt_Unidade,")
        SQL.AppendLine("       Produto.Nm_Produto,")

        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ItemProduzido")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = ItemProduzido.Cd_Produto")

        Dim InicioWhere As Boolean

        If Not CdPessoaUsuaria = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemProduzido.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If Not CdProducaoProduto = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemProduzido.Cd_ProducaoProduto=@CdProducaoProduto")
        End If

        If Not CdProduto = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemProduzido.Cd_Produto=@CdProduto")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Reads only ItemProduzido, with no Produto join and no checksum column. A row is therefore
    ''' found even when its product is missing from Produto, unlike the other select builders.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer, ByRef CdProduto As Integer) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")

        SQL.AppendLine("       ItemProduzido.Cd_Kardex,")
        SQL.AppendLine("       ItemProduzido.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ItemProduzido.Cd_ProducaoProduto,")
        SQL.AppendLine("       ItemProduzido.Cd_Produto,")
        SQL.AppendLine("       ItemProduzido.Ic_Sincronizado,")
        SQL.AppendLine("       ItemProduzido.Qt_Unidade")

        SQL.AppendLine("FROM   ItemProduzido")

        Dim InicioWhere As Boolean

        If Not CdPessoaUsuaria = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemProduzido.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If Not CdProducaoProduto = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemProduzido.Cd_ProducaoProduto=@CdProducaoProduto")
        End If

        If Not CdProduto = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemProduzido.Cd_Produto=@CdProduto")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns just the No_CheckSum column, built from the same join and filters as
    ''' _obterSQLSelect. A caller can refresh the checksum without reading the data columns again.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer, ByRef CdProduto As Integer) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")

        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ItemProduzido")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = ItemProduzido.Cd_Produto")

        Dim InicioWhere As Boolean

        If Not CdPessoaUsuaria = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemProduzido.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If Not CdProducaoProduto = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemProduzido.Cd_ProducaoProduto=@CdProducaoProduto")
        End If

        If Not CdProduto = Nothing Then
            If InicioWhere Then
                SQL.AppendLine("         And ")
            Else
                SQL.AppendLine("WHERE    ")
                InicioWhere = True
            End If
            SQL.AppendLine("ItemProduzido.Cd_Produto=@CdProduto")
        End If

        Return SQL.ToString

    End Function

#End Region

#End Region

#Region "Consultar SQL de Incluir"

    ''' <summary>
    ''' Every column, Cd_Kardex included, comes from a parameter, so the caller supplies all six
    ''' values, including the three key columns.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("INSERT INTO ItemProduzido")
        SQL.AppendLine("           (Cd_Kardex")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_ProducaoProduto")
        SQL.AppendLine("           ,Cd_Produto")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Qt_Unidade)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Kardex")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Cd_ProducaoProduto")
        SQL.AppendLine("           ,@Cd_Produto")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Qt_Unidade)")

        Return SQL.ToString

    End Function

#End Region

#Region "Consultar SQL de Alterar"

    ''' <summary>
    ''' The three key columns appear only in the WHERE, so this statement cannot move a row to other
    ''' keys. It changes only Cd_Kardex, Ic_Sincronizado and Qt_Unidade. If no row has those keys,
    ''' nothing is updated.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("Update ItemProduzido")
        SQL.AppendLine("SET    Cd_Kardex = @Cd_Kardex")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Qt_Unidade = @Qt_Unidade")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_ProducaoProduto = @Cd_ProducaoProduto")
        SQL.AppendLine("       And Cd_Produto = @Cd_Produto")

        Return SQL.ToString

    End Function

#End Region

#Region "Consultar SQL de Excluir"

    ''' <summary>
    ''' All three key parameters are always required here. Unlike the select builders, there is no
    ''' optional filter, so a 0 key is matched literally.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   ItemProduzido")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_ProducaoProduto = @Cd_ProducaoProduto")
        SQL.AppendLine("       And Cd_Produto = @Cd_Produto")

        Return SQL.ToString

    End Function


#End Region

End Class
