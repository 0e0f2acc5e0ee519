Friend Class GradeComissaoDALSQL
    ''' <summary>
    ''' Retorna o select da funcao: ConsultarIdentificador
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New System.Text.StringBuilder

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: Consultar
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdFuncao As Integer = Nothing,
                                               Optional CdGrupoCliente As Integer = Nothing,
                                               Optional CdGrupoProduto As Integer = Nothing,
                                               Optional CdPessoaUsuaria As Integer = Nothing,
                                               Optional NmGrupoCliente As String = "",
                                               Optional NmGrupoProduto As String = "") As String

        ' Builds the filtered listing. The select list and joins are fixed, and each argument that
        ' is set adds one predicate. Argument values never enter the text; they only decide which
        ' @parameters appear, so the caller must bind exactly those.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       GradeComissao.Cd_Funcao,")
        SQL.AppendLine("       GradeComissao.Cd_GrupoCliente,")
        SQL.AppendLine("       GradeComissao.Cd_GrupoProduto,")
        SQL.AppendLine("       GradeComissao.Cd_PessoaUsuaria,")
        SQL.AppendLine("       GradeComissao.Ic_Sincronizado,")
        SQL.AppendLine("       GradeComissao.Tx_Comissao,")
        SQL.AppendLine("       GrupoCliente.Nm_GrupoCliente,")
        SQL.AppendLine("       GrupoProduto.Nm_GrupoProduto,")
        ' With BINARY_CHECKSUM(*) over a joined FROM, the columns of all three tables are
        ' included. A change to a joined GrupoCliente or GrupoProduto row therefore also changes
        ' No_CheckSum for the grade rows linked to it.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   GradeComissao")
        ' These are inner joins, so a grade row whose group codes have no matching GrupoCliente or
        ' GrupoProduto row is left out of the result.
        SQL.AppendLine("       INNER JOIN GrupoCliente On GrupoCliente.Cd_GrupoCliente = GradeComissao.Cd_GrupoCliente")
        SQL.AppendLine("       INNER JOIN GrupoProduto On GrupoProduto.Cd_GrupoProduto = GradeComissao.Cd_GrupoProduto")

        ' Filtros
        Dim Filtrar As Boolean

        ' An Integer compared with Nothing is compared with 0, so a code of 0 means no filter on
        ' that column. Filtrar makes the first active filter emit WHERE and each later one emit
        ' And. For example, CdGrupoCliente=5 and CdPessoaUsuaria=7 with the other arguments left
        ' at default gives "WHERE GradeComissao.Cd_GrupoCliente=@CdGrupoCliente And
        ' GradeComissao.Cd_PessoaUsuaria=@CdPessoaUsuaria", with each part on its own line.
        If CdFuncao <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' The filter parameters here have no underscore (@CdFuncao), while insert, update and
            ' delete use @Cd_Funcao. The caller must bind the name that matches the statement it
            ' runs.
            SQL.AppendLine("GradeComissao.Cd_Funcao=@CdFuncao")
        End If

        If CdGrupoCliente <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GradeComissao.Cd_GrupoCliente=@CdGrupoCliente")
        End If

        If CdGrupoProduto <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GradeComissao.Cd_GrupoProduto=@CdGrupoProduto")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GradeComissao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' In Visual Basic a Nothing string compares equal to String.Empty, so an omitted name and
        ' a Nothing name both skip this filter. The pattern is passed only through the parameter,
        ' so any Like wildcards must be part of the bound value.
        If NmGrupoCliente <> String.Empty Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoCliente.Nm_GrupoCliente Like @NmGrupoCliente")
        End If

        If NmGrupoProduto <> String.Empty Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoProduto.Nm_GrupoProduto Like @NmGrupoProduto")
        End If

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: Obter
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdFuncao As Integer,
                                           ByRef CdGrupoCliente As Integer,
                                           ByRef CdGrupoProduto As Integer,
                                           ByRef CdPessoaUsuaria As Integer) As String

        ' Produces the same select and joins as the listing, but filters only on the four key
        ' codes. The ByRef arguments are read here and never assigned. If all four codes are 0, no
        ' WHERE is added and every joined row is returned.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       GradeComissao.Cd_Funcao,")
        SQL.AppendLine("       GradeComissao.Cd_GrupoCliente,")
        SQL.AppendLine("       GradeComissao.Cd_GrupoProduto,")
        SQL.AppendLine("       GradeComissao.Cd_PessoaUsuaria,")
        SQL.AppendLine("       GradeComissao.Ic_Sincronizado,")
        SQL.AppendLine("       GradeComissao.Tx_Comissao,")
        SQL.AppendLine("       GrupoCliente.Nm_GrupoCliente,")
        SQL.AppendLine("       GrupoProduto.Nm_GrupoProduto,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   GradeComissao")
        SQL.AppendLine("       INNER JOIN GrupoCliente On GrupoCliente.Cd_GrupoCliente = GradeComissao.Cd_GrupoCliente")
        SQL.AppendLine("       INNER JOIN GrupoProduto On GrupoProduto.Cd_GrupoProduto = GradeComissao.Cd_GrupoProduto")

        ' Filtros
        Dim Filtrar As Boolean

        If CdFuncao <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GradeComissao.Cd_Funcao=@CdFuncao")
        End If

        If CdGrupoCliente <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GradeComissao.Cd_GrupoCliente=@CdGrupoCliente")
        End If

        If CdGrupoProduto <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GradeComissao.Cd_GrupoProduto=@CdGrupoProduto")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GradeComissao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: Existem
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdFuncao As Integer,
                                            ByRef CdGrupoCliente As Integer,
                                            ByRef CdGrupoProduto As Integer,
                                            ByRef CdPessoaUsuaria As Integer) As String

        ' This query reads GradeComissao alone, with no joins and no checksum. A grade row is
        ' found even when its group codes have no matching group rows, unlike in the listing and
        ' Obter.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       GradeComissao.Cd_PessoaUsuaria,")
        SQL.AppendLine("       GradeComissao.Cd_Funcao,")
        SQL.AppendLine("       GradeComissao.Cd_GrupoCliente,")
        SQL.AppendLine("       GradeComissao.Cd_GrupoProduto,")
        SQL.AppendLine("       GradeComissao.Ic_Sincronizado,")
        SQL.AppendLine("       GradeComissao.Tx_Comissao")
        SQL.AppendLine("FROM   GradeComissao")

        ' Filtros
        Dim Filtrar As Boolean

        If CdFuncao <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GradeComissao.Cd_Funcao=@CdFuncao")
        End If

        If CdGrupoCliente <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GradeComissao.Cd_GrupoCliente=@CdGrupoCliente")
        End If

        If CdGrupoProduto <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GradeComissao.Cd_GrupoProduto=@CdGrupoProduto")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GradeComissao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: ObterNoCheckSum
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdFuncao As Integer,
                                                     ByRef CdGrupoCliente As Integer,
                                                     ByRef CdGrupoProduto As Integer,
                                                     ByRef CdPessoaUsuaria As Integer) As String

        ' Keeps the same FROM and joins as Obter, so BINARY_CHECKSUM(*) covers the same columns.
        ' The result can then be compared with a No_CheckSum read earlier to detect a change to
        ' the row or to its joined group rows.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   GradeComissao")
        SQL.AppendLine("       INNER JOIN GrupoCliente On GrupoCliente.Cd_GrupoCliente = GradeComissao.Cd_GrupoCliente")
        SQL.AppendLine("       INNER JOIN GrupoProduto On GrupoProduto.Cd_GrupoProduto = GradeComissao.Cd_GrupoProduto")

        ' Filtros
        Dim Filtrar As Boolean

        If CdFuncao <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GradeComissao.Cd_Funcao=@CdFuncao")
        End If

        If CdGrupoCliente <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GradeComissao.Cd_GrupoCliente=@CdGrupoCliente")
        End If

        If CdGrupoProduto <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GradeComissao.Cd_GrupoProduto=@CdGrupoProduto")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Filtrar = False Then
                SQL.AppendLine("WHERE    ")
                Filtrar = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GradeComissao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: Incluir
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        ' Inserts one grade row. All six underscored parameters must be bound.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("INSERT INTO GradeComissao")
        SQL.AppendLine("           (Cd_Funcao")
        SQL.AppendLine("           ,Cd_GrupoCliente")
        SQL.AppendLine("           ,Cd_GrupoProduto")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Tx_Comissao)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Funcao")
        SQL.AppendLine("           ,@Cd_GrupoCliente")
        SQL.AppendLine("           ,@Cd_GrupoProduto")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Tx_Comissao)")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: Alterar
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Only Ic_Sincronizado is written. The four key columns in WHERE select the single row,
        ' and Tx_Comissao is not changed by this statement.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update GradeComissao")
        SQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("WHERE  Cd_Funcao = @Cd_Funcao")
        SQL.AppendLine("       And Cd_GrupoCliente = @Cd_GrupoCliente")
        SQL.AppendLine("       And Cd_GrupoProduto = @Cd_GrupoProduto")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: Excluir
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        ' Removes the grade row that matches all four keys. If any key does not match, no row is
        ' deleted.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   GradeComissao")
        SQL.AppendLine("WHERE  Cd_Funcao = @Cd_Funcao")
        SQL.AppendLine("       And Cd_GrupoCliente = @Cd_GrupoCliente")
        SQL.AppendLine("       And Cd_GrupoProduto = @Cd_GrupoProduto")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: AtualizarCheckSumDeRegistroPAF
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        ' Stores in No_CheckSumPAF a checksum over a fixed literal, Ic_Sincronizado and
        ' Tx_Comissao for one keyed row. The key columns are not part of the checksum. This must
        ' be run again after those columns change, or the matching validation will return a
        ' non-zero value.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update GradeComissao")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'," &
                       "Ic_Sincronizado")
        SQL.AppendLine("      ,Tx_Comissao)")
        SQL.AppendLine("WHERE  Cd_Funcao = @Cd_Funcao")
        SQL.AppendLine("       And Cd_GrupoCliente = @Cd_GrupoCliente")
        SQL.AppendLine("       And Cd_GrupoProduto = @Cd_GrupoProduto")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: AtualizarCheckSumDeTabelaPAF
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        ' The table-level value stored is just the row count of GradeComissao. With 12 rows,
        ' No_CheckSum becomes 12. If CheckSumTabela has no row named GradeComissao, no row is
        ' updated.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM GradeComissao)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'GradeComissao'")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: ValidarCheckSumDeTabelaPAF
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        ' Returns the current row count minus the stored count. For example, 12 rows against a
        ' stored 11 gives 1, and a deletion after storing gives a negative number. If no stored
        ' row exists, the subquery yields NULL and so does the difference.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'GradeComissao') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   GradeComissao")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Retorna o select da funcao: ValidarCheckSumDeRegistroPAF
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        ' Subtracts a fresh checksum over the same literal and columns from the stored
        ' No_CheckSumPAF. The result is 0 when Ic_Sincronizado and Tx_Comissao are unchanged since
        ' the last store. It is NULL when the stored value is NULL, and there is no row when the
        ' keys match nothing.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'," &
                       "Ic_Sincronizado")
        SQL.AppendLine("      ,Tx_Comissao)")
        SQL.AppendLine("FROM   GradeComissao")
        SQL.AppendLine("WHERE  Cd_Funcao = @Cd_Funcao")
        SQL.AppendLine("       And Cd_GrupoCliente = @Cd_GrupoCliente")
        SQL.AppendLine("       And Cd_GrupoProduto = @Cd_GrupoProduto")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString
    End Function
End Class
