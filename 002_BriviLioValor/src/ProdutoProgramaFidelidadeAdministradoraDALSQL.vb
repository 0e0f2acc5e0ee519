' Builds the SQL text for reading and writing ProdutoProgramaFidelidadeAdministradora rows. These
' pair three codes (Cd_PessoaUsuaria, Cd_Produto, Cd_ProgramaFidelidadeAdministradora) with one
' text column, Ds_ModalidadeProduto. Each Shared builder starts from an empty StringBuilder and
' returns plain text, keeping no state between calls. Selects add a condition only for nonzero
' codes, opening with WHERE and joining the rest with And, whereas writes always require all three
' codes. Select placeholders drop the underscore (@CdProduto) while insert, update and delete keep
' it (@Cd_Produto), and the caller binds names to suit.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.DAO

Imports System.Text

Friend Class ProdutoProgramaFidelidadeAdministradoraDALSQL 

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim mySQL = New StringBuilder()

        ' SQL para consulta
        Return mySQL.ToString
    End Function

    ''' <summary>
    ''' Optional codes default to Nothing, which is 0, and each If converts the Integer to Boolean,
    ''' so only nonzero codes add conditions. Example: with only
    ''' CdProgramaFidelidadeAdministradora=12 set, the first two checks are skipped and canRestrict
    ''' is still False at the third. WHERE is therefore written before that single condition.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = Nothing, Optional CdProduto As Integer = Nothing, Optional CdProgramaFidelidadeAdministradora As Integer = Nothing) As String
        Dim mySQL = New StringBuilder()
        ' Records whether WHERE has been written yet. Being local, it starts False on every call.
        Dim canRestrict As Boolean

        mySQL.AppendLine("SELECT ")
        mySQL.AppendLine("       ProdutoProgramaFidelidadeAdministradora.Cd_PessoaUsuaria,")
        mySQL.AppendLine("       ProdutoProgramaFidelidadeAdministradora.Cd_Produto,")
        mySQL.AppendLine("       ProdutoProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora,")
        mySQL.AppendLine("       ProdutoProgramaFidelidadeAdministradora.Ds_ModalidadeProduto,")
        ' No_CheckSum is the SQL Server BINARY_CHECKSUM of all the row's columns, read so that
        ' values from two reads can be compared; equal values do not strictly prove the row is
        ' unchanged.
        mySQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        mySQL.AppendLine("FROM   ProdutoProgramaFidelidadeAdministradora")
        If CdPessoaUsuaria Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            ' Only the placeholder goes into the text, so a @CdPessoaUsuaria parameter has to be
            ' bound whenever this code is nonzero, or SQL Server reports an undeclared variable.
            mySQL.AppendLine("ProdutoProgramaFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoProgramaFidelidadeAdministradora.Cd_Produto=@CdProduto")
        End If
        If CdProgramaFidelidadeAdministradora Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora=@CdProgramaFidelidadeAdministradora")
        End If
        Return mySQL.ToString
    End Function

    ''' <summary>
    ''' Gives the same text as the optional-argument select but every code must be passed. The ByRef
    ''' arguments are read and never assigned, so the caller's variables come back unchanged. A zero
    ''' code widens the match rather than looking for 0.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) As String
        Dim mySQL = New StringBuilder()
        Dim canRestrict As Boolean

        mySQL.AppendLine("SELECT ")
        mySQL.AppendLine("       ProdutoProgramaFidelidadeAdministradora.Cd_PessoaUsuaria,")
        mySQL.AppendLine("       ProdutoProgramaFidelidadeAdministradora.Cd_Produto,")
        mySQL.AppendLine("       ProdutoProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora,")
        mySQL.AppendLine("       ProdutoProgramaFidelidadeAdministradora.Ds_ModalidadeProduto,")
        mySQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        mySQL.AppendLine("FROM   ProdutoProgramaFidelidadeAdministradora")
        If CdPessoaUsuaria Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoProgramaFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoProgramaFidelidadeAdministradora.Cd_Produto=@CdProduto")
        End If
        If CdProgramaFidelidadeAdministradora Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora=@CdProgramaFidelidadeAdministradora")
        End If
        Return mySQL.ToString
    End Function

    ''' <summary>
    ''' Same filters with no checksum column, fitting a check of whether any row matches.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) As String
        Dim mySQL = New StringBuilder()
        Dim canRestrict As Boolean

        mySQL.AppendLine("SELECT ")
        mySQL.AppendLine("       ProdutoProgramaFidelidadeAdministradora.Cd_PessoaUsuaria,")
        mySQL.AppendLine("       ProdutoProgramaFidelidadeAdministradora.Cd_Produto,")
        mySQL.AppendLine("       ProdutoProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora,")
        ' Ends the column list without a comma, as nothing follows it.
        mySQL.AppendLine("       ProdutoProgramaFidelidadeAdministradora.Ds_ModalidadeProduto")
        mySQL.AppendLine("FROM   ProdutoProgramaFidelidadeAdministradora")
        If CdPessoaUsuaria Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoProgramaFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoProgramaFidelidadeAdministradora.Cd_Produto=@CdProduto")
        End If
        If CdProgramaFidelidadeAdministradora Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora=@CdProgramaFidelidadeAdministradora")
        End If
        Return mySQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum column under the same filters, for comparison against a
    ''' No_CheckSum read earlier. With all three codes zero it returns one checksum for every row of
    ''' the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) As String
        Dim mySQL = New StringBuilder()
        Dim canRestrict As Boolean

        mySQL.AppendLine("SELECT ")
        mySQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        mySQL.AppendLine("FROM   ProdutoProgramaFidelidadeAdministradora")
        If CdPessoaUsuaria Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoProgramaFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoProgramaFidelidadeAdministradora.Cd_Produto=@CdProduto")
        End If
        If CdProgramaFidelidadeAdministradora Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora=@CdProgramaFidelidadeAdministradora")
        End If
        Return mySQL.ToString
    End Function

    ''' <summary>
    ''' All four placeholders need bound values. No checksum is stored, since the selects compute it
    ''' on each read.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim mySQL = New StringBuilder()

        mySQL.AppendLine("INSERT INTO ProdutoProgramaFidelidadeAdministradora")
        mySQL.AppendLine("           (Cd_PessoaUsuaria")
        mySQL.AppendLine("           ,Cd_Produto")
        mySQL.AppendLine("           ,Cd_ProgramaFidelidadeAdministradora")
        mySQL.AppendLine("           ,Ds_ModalidadeProduto)")
        mySQL.AppendLine("VALUES")
        mySQL.AppendLine("           (@Cd_PessoaUsuaria")
        mySQL.AppendLine("           ,@Cd_Produto")
        mySQL.AppendLine("           ,@Cd_ProgramaFidelidadeAdministradora")
        mySQL.AppendLine("           ,@Ds_ModalidadeProduto)")
        Return mySQL.ToString
    End Function

    ''' <summary>
    ''' Only Ds_ModalidadeProduto changes, and the three codes serve purely to locate the row.
    ''' Linking a row to other codes therefore takes a delete followed by an insert.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim mySQL = New StringBuilder()

        mySQL.AppendLine("Update ProdutoProgramaFidelidadeAdministradora")
        mySQL.AppendLine("SET    Ds_ModalidadeProduto = @Ds_ModalidadeProduto")
        mySQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        mySQL.AppendLine("       And Cd_Produto = @Cd_Produto")
        mySQL.AppendLine("       And Cd_ProgramaFidelidadeAdministradora = @Cd_ProgramaFidelidadeAdministradora")
        Return mySQL.ToString
    End Function

    ''' <summary>
    ''' Needs all three codes; this text offers no way to delete by a partial key.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim mySQL = New StringBuilder()

        mySQL.AppendLine("DELETE ")
        mySQL.AppendLine("FROM   ProdutoProgramaFidelidadeAdministradora")
        mySQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        mySQL.AppendLine("       And Cd_Produto = @Cd_Produto")
        mySQL.AppendLine("       And Cd_ProgramaFidelidadeAdministradora = @Cd_ProgramaFidelidadeAdministradora")


        Return mySQL.ToString
    End Function


End Class
