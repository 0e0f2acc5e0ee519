''' <summary>
''' Builds SQL Server command texts for per-tank stock counts kept in ConciliacaoEstoqueTanques,
''' keyed by owner (Cd_PessoaUsuaria), count date and tank number. Each method only returns text,
''' and the caller binds the @ parameters and runs it. The select builders share one pattern: an
''' optional filter is added only when its argument differs from its type's default value, so the
''' caller must bind just the parameters that appear in the text. The checksums read by
''' _consultarSQLSelect and _obterNoCheckSumSQLSelect are taken over the same joined rows, so a
''' stored value can be compared with a fresh one. The save batch turns one day's tank counts into
''' per pipe system differences against EstoqueSisTubulacao, the result query shows the same
''' figures, and the delete query removes tank counts that have no matching per system row.
''' </summary>
Friend Class ConciliacaoEstoqueTanquesDALSQL

#Region "Consultar"

#Region "SELECT"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql As New System.Text.StringBuilder

        Return sql.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Int32 = Nothing, Optional DtConciliacao As Date = Nothing, Optional NoTanque As Byte = Nothing) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ConciliacaoEstoqueTanques.Cd_PessoaUsuaria,")
        sql.AppendLine("       ConciliacaoEstoqueTanques.Dt_Conciliacao,")
        sql.AppendLine("       ConciliacaoEstoqueTanques.Ic_Sincronizado,")
        sql.AppendLine("       ConciliacaoEstoqueTanques.No_Tanque,")
        sql.AppendLine("       ConciliacaoEstoqueTanques.Qt_Estoque,")
        sql.AppendLine("       Produto.Cd_Produto,")
        sql.AppendLine("       Produto.Nm_Produto,")
        ' BINARY_CHECKSUM(*) covers every column of the joined Tanque and Produto rows as well, so
        ' a change in a tank or product row also changes the value.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        sql.AppendLine("FROM   ConciliacaoEstoqueTanques")
        ' The inner joins drop any count whose tank, or whose tank's product, has no row for the
        ' same owner.
        sql.AppendLine("       INNER JOIN Tanque On Tanque.Cd_PessoaUsuaria = ConciliacaoEstoqueTanques.Cd_PessoaUsuaria")
        sql.AppendLine("	                     And Tanque.No_Tanque = ConciliacaoEstoqueTanques.No_Tanque")
        sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = Tanque.Cd_PessoaUsuaria")
        sql.AppendLine("	                      And Produto.Cd_Produto = Tanque.Cd_Produto")

        ' Starts as False. The first filter added writes WHERE and sets the flag, and each later
        ' filter is prefixed with And.
        Dim Where As Boolean = Nothing

        If CdPessoaUsuaria <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ConciliacaoEstoqueTanques.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtConciliacao <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ConciliacaoEstoqueTanques.Dt_Conciliacao =@DtConciliacao")
        End If
        If NoTanque <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ConciliacaoEstoqueTanques.No_Tanque=@NoTanque")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but all three keys are required. The ByRef
    ''' arguments are only read, and a key passed as its default value still drops its filter.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef DtConciliacao As Date, ByRef NoTanque As Byte) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ConciliacaoEstoqueTanques.Cd_PessoaUsuaria,")
        sql.AppendLine("       ConciliacaoEstoqueTanques.Dt_Conciliacao,")
        sql.AppendLine("       ConciliacaoEstoqueTanques.Ic_Sincronizado,")
        sql.AppendLine("       ConciliacaoEstoqueTanques.No_Tanque,")
        sql.AppendLine("       ConciliacaoEstoqueTanques.Qt_Estoque,")
        sql.AppendLine("       Produto.Cd_Produto,")
        sql.AppendLine("       Produto.Nm_Produto,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        sql.AppendLine("FROM   ConciliacaoEstoqueTanques")
        sql.AppendLine("       INNER JOIN Tanque On Tanque.Cd_PessoaUsuaria = ConciliacaoEstoqueTanques.Cd_PessoaUsuaria")
        sql.AppendLine("	                     And Tanque.No_Tanque = ConciliacaoEstoqueTanques.No_Tanque")
        sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = Tanque.Cd_PessoaUsuaria")
        sql.AppendLine("	                      And Produto.Cd_Produto = Tanque.Cd_Produto")

        Dim Where As Boolean = Nothing

        If CdPessoaUsuaria <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ConciliacaoEstoqueTanques.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtConciliacao <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ConciliacaoEstoqueTanques.Dt_Conciliacao =@DtConciliacao")
        End If
        If NoTanque <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ConciliacaoEstoqueTanques.No_Tanque=@NoTanque")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Reads the table on its own, without the Tanque and Produto joins and without a checksum, so
    ''' a count is found even when its tank or product row is missing.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef DtConciliacao As Date, ByRef NoTanque As Byte) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ConciliacaoEstoqueTanques.Cd_PessoaUsuaria,")
        sql.AppendLine("       ConciliacaoEstoqueTanques.Dt_Conciliacao,")
        sql.AppendLine("       ConciliacaoEstoqueTanques.Ic_Sincronizado,")
        sql.AppendLine("       ConciliacaoEstoqueTanques.No_Tanque,")
        sql.AppendLine("       ConciliacaoEstoqueTanques.Qt_Estoque")
        sql.AppendLine("FROM   ConciliacaoEstoqueTanques")

        Dim Where As Boolean = Nothing

        If CdPessoaUsuaria <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ConciliacaoEstoqueTanques.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtConciliacao <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ConciliacaoEstoqueTanques.Dt_Conciliacao =@DtConciliacao")
        End If
        If NoTanque <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ConciliacaoEstoqueTanques.No_Tanque=@NoTanque")
        End If

        Return sql.ToString

    End Function
    ''' <summary>
    ''' Keeps the FROM and joins of _consultarSQLSelect, so the checksum it returns equals the
    ''' No_CheckSum read there for the same unchanged row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef DtConciliacao As Date, ByRef NoTanque As Byte) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        sql.AppendLine("FROM   ConciliacaoEstoqueTanques")
        sql.AppendLine("       INNER JOIN Tanque On Tanque.Cd_PessoaUsuaria = ConciliacaoEstoqueTanques.Cd_PessoaUsuaria")
        sql.AppendLine("	                     And Tanque.No_Tanque = ConciliacaoEstoqueTanques.No_Tanque")
        sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = Tanque.Cd_PessoaUsuaria")
        sql.AppendLine("	                      And Produto.Cd_Produto = Tanque.Cd_Produto")

        Dim Where As Boolean = Nothing

        If CdPessoaUsuaria <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ConciliacaoEstoqueTanques.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtConciliacao <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ConciliacaoEstoqueTanques.Dt_Conciliacao =@DtConciliacao")
        End If
        If NoTanque <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ConciliacaoEstoqueTanques.No_Tanque=@NoTanque")
        End If

        Return sql.ToString

    End Function

#End Region

#Region "INSERT"

    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("INSERT INTO ConciliacaoEstoqueTanques")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Dt_Conciliacao")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_Tanque")
        sql.AppendLine("           ,Qt_Estoque)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Dt_Conciliacao")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_Tanque")
        sql.AppendLine("           ,@Qt_Estoque)")

        Return sql.ToString

    End Function

#End Region

#Region "UPDATE"

    ''' <summary>
    ''' Rows are matched on the three key columns, and only the sync flag and the quantity can
    ''' change. Moving a count to another tank or date therefore needs a delete followed by an
    ''' insert.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Update ConciliacaoEstoqueTanques")
        sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Qt_Estoque = @Qt_Estoque")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Dt_Conciliacao = @Dt_Conciliacao")
        sql.AppendLine("       And No_Tanque = @No_Tanque")

        Return sql.ToString

    End Function

#End Region

#Region "DELETE"

    ''' <summary>
    ''' Matches rows on the same three key columns as the update, so all three parameters must be
    ''' bound.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ConciliacaoEstoqueTanques")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Dt_Conciliacao = @Dt_Conciliacao")
        sql.AppendLine("       And No_Tanque = @No_Tanque")

        Return sql.ToString

    End Function

#End Region

#Region "PAF"

#Region "UPDATE"

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Update ConciliacaoEstoqueTanques")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'" &
        "Ic_Sincronizado")
        sql.AppendLine("      ,Qt_Estoque")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Dt_Conciliacao = @Dt_Conciliacao")
        sql.AppendLine("       And No_Tanque = @No_Tanque")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Stores the current row count of ConciliacaoEstoqueTanques in the CheckSumTabela row named
    ''' for that table. It has to run after inserts and deletes for the validation query below to
    ''' read zero.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ConciliacaoEstoqueTanques)")
        sql.AppendLine("WHERE  Nm_Tabela = 'ConciliacaoEstoqueTanques'")

        Return sql.ToString

    End Function

#End Region

#Region "SELECT"

    ''' <summary>
    ''' Returns the live row count minus the count stored by _selectUpDateCheckSumDeTabelaPAFSQL.
    ''' The result is 0 when they agree, 2 when 10 were stored and 12 rows exist now, and negative
    ''' after deletions. With no CheckSumTabela row for the table, the subquery and the result are
    ''' both NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'ConciliacaoEstoqueTanques') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   ConciliacaoEstoqueTanques")

        Return sql.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'" &
        "Ic_Sincronizado")
        sql.AppendLine("      ,Qt_Estoque")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Dt_Conciliacao = @Dt_Conciliacao")
        sql.AppendLine("       And No_Tanque = @No_Tanque")

        Return sql.ToString

    End Function

#End Region

#End Region

#End Region

#Region "Salvar"
    Friend Shared Function _salvarConciliacaoEstoqueTanquesSQL() As String

        Dim sql As New System.Text.StringBuilder

        ' Drops any #DiferencaEstoque left in the session, because SELECT INTO fails when the
        ' table already exists.
        sql.AppendLine("if object_id('tempdb..#DiferencaEstoque') is not null")
        sql.AppendLine("   drop table #DiferencaEstoque")
        sql.AppendLine("")
        sql.AppendLine("SELECT   ConciliacaoEstoqueTanques.Cd_PessoaUsuaria,")
        sql.AppendLine("         Tanque.Cd_SisTubulacao,")
        sql.AppendLine("		 @DtConciliacao As Dt_Conciliacao,")
        ' Example: tanks of pipe system 7 counted at 3000 and 2000 against a system stock of 5200
        ' give Qt_Diferenca -200. A positive value means more was counted than the system holds.
        sql.AppendLine("         Sum(ConciliacaoEstoqueTanques.Qt_Estoque) - EstoqueSisTubulacao.Qt_Estoque As Qt_Diferenca")
        sql.AppendLine("INTO     #DiferencaEstoque")
        sql.AppendLine("FROM     ConciliacaoEstoqueTanques")
        sql.AppendLine("         INNER JOIN Tanque On ConciliacaoEstoqueTanques.Cd_PessoaUsuaria = Tanque.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ConciliacaoEstoqueTanques.No_Tanque = Tanque.No_Tanque")
        sql.AppendLine("         INNER JOIN SisTubulacao ON SisTubulacao.Cd_PessoaUsuaria = Tanque.Cd_PessoaUsuaria")
        sql.AppendLine("                    And SisTubulacao.Cd_SisTubulacao = Tanque.Cd_SisTubulacao")
        ' Only systems with an EstoqueSisTubulacao row on the same day take part, so a system
        ' without one gets no difference written. Grouping by the stock quantity gives one row per
        ' system only when that system has a single stock row for the day.
        sql.AppendLine("         INNER JOIN EstoqueSisTubulacao On EstoqueSisTubulacao.Cd_PessoaUsuaria = Tanque.Cd_PessoaUsuaria")
        sql.AppendLine("                    And EstoqueSisTubulacao.Cd_SisTubulacao = Tanque.Cd_SisTubulacao")
        sql.AppendLine("					And Convert(Date,EstoqueSisTubulacao.Dt_Estoque) = @DtConciliacao")
        sql.AppendLine("WHERE    ConciliacaoEstoqueTanques.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Convert(Date, ...) compares days only, so times stored in Dt_Estoque or Dt_Conciliacao
        ' are ignored, while @DtConciliacao is written into the temp table as given.
        sql.AppendLine("         And Convert(Date,ConciliacaoEstoqueTanques.Dt_Conciliacao) = @DtConciliacao")
        sql.AppendLine("GROUP BY ConciliacaoEstoqueTanques.Cd_PessoaUsuaria,")
        sql.AppendLine("         Tanque.Cd_SisTubulacao,")
        sql.AppendLine("		 EstoqueSisTubulacao.Qt_Estoque")
        sql.AppendLine("")
        ' Overwrites the difference and the employee on the system's existing rows for that day.
        ' The INSERT that follows covers systems with no such row, so together the two update
        ' existing rows or add the missing ones.
        sql.AppendLine("UPDATE   ConciliacaoEstoqueSisTubulacao")
        sql.AppendLine("SET      Qt_Diferenca = #DiferencaEstoque.Qt_Diferenca,")
        sql.AppendLine("         Cd_FuncionarioFez =  @CdFuncionarioFez")
        sql.AppendLine("FROM     #DiferencaEstoque")
        sql.AppendLine("         INNER JOIN ConciliacaoEstoqueSisTubulacao ON ConciliacaoEstoqueSisTubulacao.Cd_PessoaUsuaria = #DiferencaEstoque.Cd_PessoaUsuaria")
        sql.AppendLine("		            And ConciliacaoEstoqueSisTubulacao.Cd_SisTubulacao = #DiferencaEstoque.Cd_SisTubulacao")
        sql.AppendLine("					And Convert(Date,ConciliacaoEstoqueSisTubulacao.Dt_Conciliacao) = Convert(Date,#DiferencaEstoque.Dt_Conciliacao)")

        sql.AppendLine("")
        sql.AppendLine("INSERT INTO ConciliacaoEstoqueSisTubulacao (Cd_PessoaUsuaria,Cd_SisTubulacao,Dt_Conciliacao,Qt_Diferenca,Cd_FuncionarioFez)")
        sql.AppendLine("SELECT   #DiferencaEstoque.Cd_PessoaUsuaria,")
        sql.AppendLine("         #DiferencaEstoque.Cd_SisTubulacao,")
        sql.AppendLine("         #DiferencaEstoque.Dt_Conciliacao, ")
        sql.AppendLine("         #DiferencaEstoque.Qt_Diferenca,")
        sql.AppendLine("         @CdFuncionarioFez As Cd_FuncionarioFez")
        sql.AppendLine("FROM     #DiferencaEstoque")
        sql.AppendLine("         LEFT JOIN ConciliacaoEstoqueSisTubulacao ON ConciliacaoEstoqueSisTubulacao.Cd_PessoaUsuaria = #DiferencaEstoque.Cd_PessoaUsuaria")
        sql.AppendLine("		            And ConciliacaoEstoqueSisTubulacao.Cd_SisTubulacao = #DiferencaEstoque.Cd_SisTubulacao")
        sql.AppendLine("					And Convert(Date,ConciliacaoEstoqueSisTubulacao.Dt_Conciliacao) = Convert(Date,#DiferencaEstoque.Dt_Conciliacao)")
        ' IS NULL on the left-joined key keeps only temp rows with no match, so a system already
        ' updated above isn't inserted a second time.
        sql.AppendLine("WHERE    ConciliacaoEstoqueSisTubulacao.Cd_SisTubulacao IS NULL")
        sql.AppendLine("")
        ' SisTubulacao keeps only the latest saved difference, whatever its date.
        sql.AppendLine("UPDATE   SisTubulacao")
        sql.AppendLine("SET      Qt_Diferenca = #DiferencaEstoque.Qt_Diferenca")
        sql.AppendLine("FROM     #DiferencaEstoque")
        sql.AppendLine("         INNER JOIN SisTubulacao ON SisTubulacao.Cd_PessoaUsuaria = #DiferencaEstoque.Cd_PessoaUsuaria")
        sql.AppendLine("		            And SisTubulacao.Cd_SisTubulacao = #DiferencaEstoque.Cd_SisTubulacao")
        sql.AppendLine("")
        ' The temp table is dropped again at the end so that a later run in the same session
        ' starts clean.
        sql.AppendLine("if object_id('tempdb..#DiferencaEstoque') is not null")
        sql.AppendLine("   drop table #DiferencaEstoque")

        Return sql.ToString

    End Function

    Friend Shared Function _consultarResultadoConciliacaoEstoqueTanquesSQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT  SisTubulacao.Cd_SisTubulacao,")
        sql.AppendLine("        SisTubulacao.Nm_SisTubulacao,")
        sql.AppendLine("        Produto.Nm_Produto,")
        sql.AppendLine("        Sum(ConciliacaoEstoqueTanques.Qt_Estoque) As Qt_EstoqueFisico,")
        sql.AppendLine("        EstoqueSisTubulacao.Qt_Estoque As Qt_EstoqueSistema,")
        ' Uses the same formula as the save batch, so 3000 + 2000 counted against 5200 in stock
        ' shows -200.
        sql.AppendLine("        Sum(ConciliacaoEstoqueTanques.Qt_Estoque) - EstoqueSisTubulacao.Qt_Estoque As Qt_Diferenca")
        sql.AppendLine("FROM    ConciliacaoEstoqueTanques")
        sql.AppendLine("        INNER JOIN Tanque On ConciliacaoEstoqueTanques.Cd_PessoaUsuaria = Tanque.Cd_PessoaUsuaria")
        sql.AppendLine("                   And ConciliacaoEstoqueTanques.No_Tanque = Tanque.No_Tanque")
        sql.AppendLine("        INNER JOIN SisTubulacao ON SisTubulacao.Cd_PessoaUsuaria = Tanque.Cd_PessoaUsuaria")
        sql.AppendLine("                   And SisTubulacao.Cd_SisTubulacao = Tanque.Cd_SisTubulacao")
        sql.AppendLine("        INNER JOIN Produto On Tanque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                   And Tanque.Cd_Produto = Produto.Cd_Produto")
        sql.AppendLine("        INNER JOIN EstoqueSisTubulacao On EstoqueSisTubulacao.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                   And EstoqueSisTubulacao.Cd_SisTubulacao = Tanque.Cd_SisTubulacao")
        sql.AppendLine("WHERE    ConciliacaoEstoqueTanques.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Convert(Date,ConciliacaoEstoqueTanques.Dt_Conciliacao) = @DtConciliacao")
        sql.AppendLine("         And Convert(Date,EstoqueSisTubulacao.Dt_Estoque) = @DtEstoque")
        sql.AppendLine("GROUP BY SisTubulacao.Cd_SisTubulacao,")
        sql.AppendLine("         SisTubulacao.Nm_SisTubulacao,")
        ' Grouping by product name splits a system whose tanks hold different products into one
        ' row per product, and each of those rows is compared with the system's whole stock.
        sql.AppendLine("         Produto.Nm_Produto,")
        sql.AppendLine("         EstoqueSisTubulacao.Qt_Estoque")
        sql.AppendLine("ORDER BY SisTubulacao.Nm_SisTubulacao")

        Return sql.ToString

    End Function


    ''' <summary>
    ''' Deletes the owner's tank counts whose pipe system has no ConciliacaoEstoqueSisTubulacao row
    ''' for the same date, that is, counts the save batch never turned into a result. Rows whose
    ''' tank is missing are left in place, because the inner join drops them.
    ''' </summary>
    Friend Shared Function _consultarDeletarConciliacaoDeTanquesQueEstaSemConciliacaoEstoqueSisTubulacaoSQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("DELETE ConciliacaoEstoqueTanques")
        sql.AppendLine("FROM   ConciliacaoEstoqueTanques")
        sql.AppendLine("       INNER JOIN Tanque ON Tanque.Cd_PessoaUsuaria = ConciliacaoEstoqueTanques.Cd_PessoaUsuaria")
        sql.AppendLine("	                    And Tanque.No_Tanque = ConciliacaoEstoqueTanques.No_Tanque")
        sql.AppendLine("	   LEFT JOIN ConciliacaoEstoqueSisTubulacao ON ConciliacaoEstoqueSisTubulacao.Cd_PessoaUsuaria = ConciliacaoEstoqueTanques.Cd_PessoaUsuaria")
        sql.AppendLine("	                                           And ConciliacaoEstoqueSisTubulacao.Cd_SisTubulacao = Tanque.Cd_SisTubulacao")
        ' This date match is exact, unlike the day-only comparison of the save batch, so a count
        ' survives only when its Dt_Conciliacao equals the stored per system date down to the
        ' time.
        sql.AppendLine("				                               And ConciliacaoEstoqueSisTubulacao.Dt_Conciliacao = ConciliacaoEstoqueTanques.Dt_Conciliacao")
        sql.AppendLine("WHERE  ConciliacaoEstoqueTanques.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And ConciliacaoEstoqueSisTubulacao.Cd_SisTubulacao IS NULL")

        sql.AppendLine("")

        Return sql.ToString

    End Function

#End Region

End Class
