' Builds the SQL text for reading and writing ProdutoPermitidoCentroDeCustoCliente rows. Each row
' is identified by four codes: Cd_CentroDeCustoCliente, Cd_Cliente, Cd_PessoaUsuaria and
' Cd_Produto. Every builder is Shared and starts from a local StringBuilder, so nothing is kept
' between calls and nothing is executed here; the caller creates the command and binds its
' parameters. The four select builders share one filter scheme in which each nonzero code adds an
' equality test and a zero code leaves that column unfiltered. Insert, update and delete always
' name all four codes. Their placeholders carry an underscore (@Cd_Cliente) while the selects use
' none (@CdCliente), so the bound names must match the builder used.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.DAO

Imports System.Text

Friend Class ProdutoPermitidoCentroDeCustoClienteDALSQL 

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim mySQL = New StringBuilder()

        ' SQL para consulta
        Return mySQL.ToString
    End Function

    ''' <summary>
    ''' Lists rows plus a per-row checksum. Each argument defaults to Nothing, which for Integer is
    ''' 0, and each If converts the Integer to Boolean, true only when it is nonzero. So an omitted
    ''' or zero code adds no condition, while negative codes do filter. With every code zero no
    ''' WHERE is written and the whole table comes back.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdCentroDeCustoCliente As Integer = Nothing, Optional CdCliente As Integer = Nothing, Optional CdPessoaUsuaria As Integer = Nothing, Optional CdProduto As Integer = Nothing) As String
        Dim mySQL = New StringBuilder()
        ' Stays False until the first active filter writes WHERE; every later filter then writes
        ' And instead. Example: CdCliente=7 and CdProduto=3 with the others 0 gives WHERE, the
        ' Cd_Cliente test, And, then the Cd_Produto test, always in parameter order.
        Dim canRestrict As Boolean

        mySQL.AppendLine("SELECT ")
        mySQL.AppendLine("       ProdutoPermitidoCentroDeCustoCliente.Cd_CentroDeCustoCliente,")
        mySQL.AppendLine("       ProdutoPermitidoCentroDeCustoCliente.Cd_Cliente,")
        mySQL.AppendLine("       ProdutoPermitidoCentroDeCustoCliente.Cd_PessoaUsuaria,")
        mySQL.AppendLine("       ProdutoPermitidoCentroDeCustoCliente.Cd_Produto,")
        mySQL.AppendLine("       ProdutoPermitidoCentroDeCustoCliente.Ic_Sincronizado,")
        mySQL.AppendLine("       ProdutoPermitidoCentroDeCustoCliente.Qt_Unidade,")
        ' SQL Server computes BINARY_CHECKSUM(*) over all columns of the row, so a caller can
        ' compare No_CheckSum between two reads to notice a change; equal checksums do not
        ' strictly prove equal rows.
        mySQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        mySQL.AppendLine("FROM   ProdutoPermitidoCentroDeCustoCliente")
        ' Only the placeholder enters the text, never the value, so @CdCentroDeCustoCliente must
        ' be bound whenever this code is nonzero, or SQL Server rejects the undeclared variable.
        If CdCentroDeCustoCliente Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoPermitidoCentroDeCustoCliente.Cd_CentroDeCustoCliente=@CdCentroDeCustoCliente")
        End If
        If CdCliente Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoPermitidoCentroDeCustoCliente.Cd_Cliente=@CdCliente")
        End If
        If CdPessoaUsuaria Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoPermitidoCentroDeCustoCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoPermitidoCentroDeCustoCliente.Cd_Produto=@CdProduto")
        End If
        Return mySQL.ToString
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect but requires all four codes. They are passed
    ''' ByRef yet only read and never assigned here. A zero code still drops its condition instead
    ''' of matching 0, so leaving part of the key at 0 can return more than one row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdCentroDeCustoCliente As Integer, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As String
        Dim mySQL = New StringBuilder()
        Dim canRestrict As Boolean

        mySQL.AppendLine("SELECT ")
        mySQL.AppendLine("       ProdutoPermitidoCentroDeCustoCliente.Cd_CentroDeCustoCliente,")
        mySQL.AppendLine("       ProdutoPermitidoCentroDeCustoCliente.Cd_Cliente,")
        mySQL.AppendLine("       ProdutoPermitidoCentroDeCustoCliente.Cd_PessoaUsuaria,")
        mySQL.AppendLine("       ProdutoPermitidoCentroDeCustoCliente.Cd_Produto,")
        mySQL.AppendLine("       ProdutoPermitidoCentroDeCustoCliente.Ic_Sincronizado,")
        mySQL.AppendLine("       ProdutoPermitidoCentroDeCustoCliente.Qt_Unidade,")
        mySQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        mySQL.AppendLine("FROM   ProdutoPermitidoCentroDeCustoCliente")
        If CdCentroDeCustoCliente Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoPermitidoCentroDeCustoCliente.Cd_CentroDeCustoCliente=@CdCentroDeCustoCliente")
        End If
        If CdCliente Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoPermitidoCentroDeCustoCliente.Cd_Cliente=@CdCliente")
        End If
        If CdPessoaUsuaria Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoPermitidoCentroDeCustoCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoPermitidoCentroDeCustoCliente.Cd_Produto=@CdProduto")
        End If
        Return mySQL.ToString
    End Function

    ''' <summary>
    ''' Same columns and filters without the checksum, suited to judging existence by whether any
    ''' row matches.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCentroDeCustoCliente As Integer, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As String
        Dim mySQL = New StringBuilder()
        Dim canRestrict As Boolean

        mySQL.AppendLine("SELECT ")
        mySQL.AppendLine("       ProdutoPermitidoCentroDeCustoCliente.Cd_CentroDeCustoCliente,")
        mySQL.AppendLine("       ProdutoPermitidoCentroDeCustoCliente.Cd_Cliente,")
        mySQL.AppendLine("       ProdutoPermitidoCentroDeCustoCliente.Cd_PessoaUsuaria,")
        mySQL.AppendLine("       ProdutoPermitidoCentroDeCustoCliente.Cd_Produto,")
        mySQL.AppendLine("       ProdutoPermitidoCentroDeCustoCliente.Ic_Sincronizado,")
        ' This column closes the list without a trailing comma because no checksum follows; adding
        ' a column after it needs the comma put back.
        mySQL.AppendLine("       ProdutoPermitidoCentroDeCustoCliente.Qt_Unidade")
        mySQL.AppendLine("FROM   ProdutoPermitidoCentroDeCustoCliente")
        If CdCentroDeCustoCliente Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoPermitidoCentroDeCustoCliente.Cd_CentroDeCustoCliente=@CdCentroDeCustoCliente")
        End If
        If CdCliente Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoPermitidoCentroDeCustoCliente.Cd_Cliente=@CdCliente")
        End If
        If CdPessoaUsuaria Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoPermitidoCentroDeCustoCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoPermitidoCentroDeCustoCliente.Cd_Produto=@CdProduto")
        End If
        Return mySQL.ToString
    End Function

    ''' <summary>
    ''' Selects only the per-row checksum under the same filter rules, letting a caller compare it
    ''' with an earlier No_CheckSum without fetching the data columns. With all codes zero it
    ''' returns one checksum per row of the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCentroDeCustoCliente As Integer, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As String
        Dim mySQL = New StringBuilder()
        Dim canRestrict As Boolean

        mySQL.AppendLine("SELECT ")
        mySQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        mySQL.AppendLine("FROM   ProdutoPermitidoCentroDeCustoCliente")
        If CdCentroDeCustoCliente Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoPermitidoCentroDeCustoCliente.Cd_CentroDeCustoCliente=@CdCentroDeCustoCliente")
        End If
        If CdCliente Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoPermitidoCentroDeCustoCliente.Cd_Cliente=@CdCliente")
        End If
        If CdPessoaUsuaria Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoPermitidoCentroDeCustoCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoPermitidoCentroDeCustoCliente.Cd_Produto=@CdProduto")
        End If
        Return mySQL.ToString
    End Function

    ''' <summary>
    ''' Writes all six columns, each of which needs a bound value. The placeholders carry an
    ''' underscore, unlike the select filters, so parameters built for a select cannot be reused
    ''' here. No_CheckSum is not stored, since the selects compute it on each read.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim mySQL = New StringBuilder()

        mySQL.AppendLine("INSERT INTO ProdutoPermitidoCentroDeCustoCliente")
        mySQL.AppendLine("           (Cd_CentroDeCustoCliente")
        mySQL.AppendLine("           ,Cd_Cliente")
        mySQL.AppendLine("           ,Cd_PessoaUsuaria")
        mySQL.AppendLine("           ,Cd_Produto")
        mySQL.AppendLine("           ,Ic_Sincronizado")
        mySQL.AppendLine("           ,Qt_Unidade)")
        mySQL.AppendLine("VALUES")
        mySQL.AppendLine("           (@Cd_CentroDeCustoCliente")
        mySQL.AppendLine("           ,@Cd_Cliente")
        mySQL.AppendLine("           ,@Cd_PessoaUsuaria")
        mySQL.AppendLine("           ,@Cd_Produto")
        mySQL.AppendLine("           ,@Ic_Sincronizado")
        mySQL.AppendLine("           ,@Qt_Unidade)")
        Return mySQL.ToString
    End Function

    ''' <summary>
    ''' Changes only Ic_Sincronizado and Qt_Unidade. The four codes appear only in WHERE, so this
    ''' statement cannot move a row to other codes. If the codes match no row, nothing is changed
    ''' and no error arises from the text itself.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim mySQL = New StringBuilder()

        mySQL.AppendLine("Update ProdutoPermitidoCentroDeCustoCliente")
        mySQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        mySQL.AppendLine("      ,Qt_Unidade = @Qt_Unidade")
        mySQL.AppendLine("WHERE  Cd_CentroDeCustoCliente = @Cd_CentroDeCustoCliente")
        mySQL.AppendLine("       And Cd_Cliente = @Cd_Cliente")
        mySQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        mySQL.AppendLine("       And Cd_Produto = @Cd_Produto")
        Return mySQL.ToString
    End Function

    ''' <summary>
    ''' Deletes by the exact combination of all four codes. Unlike the selects there is no optional
    ''' filtering: every placeholder must be bound, and a partial key cannot be expressed.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim mySQL = New StringBuilder()

        mySQL.AppendLine("DELETE ")
        mySQL.AppendLine("FROM   ProdutoPermitidoCentroDeCustoCliente")
        mySQL.AppendLine("WHERE  Cd_CentroDeCustoCliente = @Cd_CentroDeCustoCliente")
        mySQL.AppendLine("       And Cd_Cliente = @Cd_Cliente")
        mySQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        mySQL.AppendLine("       And Cd_Produto = @Cd_Produto")


        Return mySQL.ToString
    End Function


End Class
