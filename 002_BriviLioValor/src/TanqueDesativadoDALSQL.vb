' Builds SQL Server command text for TanqueDesativado, whose write commands find rows by user,
' deactivation date and tank number. Each function returns a string, and the caller binds the
' parameters it names. The read builders add one WHERE condition for each argument that differs
' from 0, or from Nothing for the date, and join the conditions with And. The write commands use
' underscored parameter names, while the filters use names such as @CdPessoaUsuaria. The integrity
' commands work in pairs: one stores a per-row checksum over the non-key columns in No_CheckSumPAF
' or a row count in CheckSumTabela, and a matching query returns the difference from a fresh
' value.
Imports System.Text

''' <summary>
''' Comandos SQL para o acesso da tabela TanqueDesativado
''' </summary>
Friend Class TanqueDesativadoDALSQL

    ''' <summary>
    ''' SQL para consultar as informações da Tanque pela chave primária
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim strSQL As New StringBuilder()
        '
        Return strSQL.ToString()
    End Function


    ''' <summary>
    ''' Gera o código SQL para consultar os dados de TanqueDesativado
    ''' </summary>
    ''' <returns>String com o código SQL</returns>
    ''' <remarks></remarks>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0,
												Optional ByVal DtDesativacao As Date = Nothing,
												Optional ByVal NoTanque As Integer = 0
												) As String
        ' The INNER JOIN to Produto on user and product code leaves out deactivated tanks whose
        ' product row is missing. BINARY_CHECKSUM(*) adds a value taken over the joined row.
        Dim strSQL As New StringBuilder()
        '
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       TanqueDesativado.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       TanqueDesativado.Dt_Desativacao,")
        strSQL.AppendLine("       TanqueDesativado.No_Tanque,")
        strSQL.AppendLine("       TanqueDesativado.Cd_Produto,")
        strSQL.AppendLine("       TanqueDesativado.Cd_SisTubulacao,")
        strSQL.AppendLine("       TanqueDesativado.Ic_Sincronizado,")
        strSQL.AppendLine("       TanqueDesativado.Qt_Capacidade,")
        strSQL.AppendLine("       Produto.Nm_Produto,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   TanqueDesativado")
        strSQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = TanqueDesativado.Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Produto.Cd_Produto = TanqueDesativado.Cd_Produto")
        ' 
        Dim bolWhere As Boolean
        '
        If CdPessoaUsuaria <> 0 Then
            ' bolWhere makes the first active filter start the WHERE clause and each later one add
            ' And. Example: CdPessoaUsuaria 5, DtDesativacao left at Nothing and NoTanque 3
            ' produce WHERE TanqueDesativado.Cd_PessoaUsuaria=@CdPessoaUsuaria And
            ' TanqueDesativado.No_Tanque=@NoTanque.
            If Not bolWhere Then
                strSQL.AppendLine("WHERE    ")
                bolWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TanqueDesativado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' Nothing for a Date is its default value, so an unset date adds no condition. Because the
        ' write commands include the date in their key, leaving it out can match several
        ' deactivations of the same tank number.
        If DtDesativacao <> Nothing Then
            If Not bolWhere Then
                strSQL.AppendLine("WHERE    ")
                bolWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TanqueDesativado.Dt_Desativacao=@DtDesativacao")
        End If
        ' NoTanque is an Integer here, not the Byte used for Tanque, and 0 again means no filter.
        If NoTanque <> 0 Then
            If Not bolWhere Then
                strSQL.AppendLine("WHERE    ")
                bolWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TanqueDesativado.No_Tanque=@NoTanque")
        End If
        Return strSQL.ToString()
    End Function

    ''' <summary>
    ''' Comando SQL para consultar os dados de TanqueDesativado
    ''' </summary>
    ''' <returns>String com o comando SQL</returns>
    ''' <remarks></remarks>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DtDesativacao As Date, ByRef NoTanque As Integer) As String
        ' Uses the same columns, join and filter rules as _consultarSQLSelect. The three ByRef
        ' arguments are only read. When all three are set, the conditions cover the same three
        ' columns that the update and delete commands use as their key.
        Dim strSQL As New StringBuilder()
        '
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       TanqueDesativado.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       TanqueDesativado.Dt_Desativacao,")
        strSQL.AppendLine("       TanqueDesativado.No_Tanque,")
        strSQL.AppendLine("       TanqueDesativado.Cd_Produto,")
        strSQL.AppendLine("       TanqueDesativado.Cd_SisTubulacao,")
        strSQL.AppendLine("       TanqueDesativado.Ic_Sincronizado,")
        strSQL.AppendLine("       TanqueDesativado.Qt_Capacidade,")
        strSQL.AppendLine("       Produto.Nm_Produto,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   TanqueDesativado")
        strSQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = TanqueDesativado.Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Produto.Cd_Produto = TanqueDesativado.Cd_Produto")
        '
        Dim bolWhere As Boolean
        '
        If CdPessoaUsuaria <> 0 Then
            If Not bolWhere Then
                strSQL.AppendLine("WHERE    ")
                bolWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TanqueDesativado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtDesativacao <> Nothing Then
            If Not bolWhere Then
                strSQL.AppendLine("WHERE    ")
                bolWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TanqueDesativado.Dt_Desativacao=@DtDesativacao")
        End If
        If NoTanque <> 0 Then
            If Not bolWhere Then
                strSQL.AppendLine("WHERE    ")
                bolWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TanqueDesativado.No_Tanque=@NoTanque")
        End If
        ' 
        Return strSQL.ToString()
    End Function

    ''' <summary>
    ''' Comando SQL para consultar os dados de TanqueDesativado
    ''' </summary>
    ''' <returns>String com o comando SQL</returns>
    ''' <remarks></remarks>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DtDesativacao As Date, ByRef NoTanque As Integer) As String
        ' Reads TanqueDesativado without the Produto join or checksum, so a row comes back whether
        ' or not its product row still exists. The filters behave as in the other select builders.
        Dim strSQL As New StringBuilder()
        '
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       TanqueDesativado.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       TanqueDesativado.Dt_Desativacao,")
        strSQL.AppendLine("       TanqueDesativado.No_Tanque,")
        strSQL.AppendLine("       TanqueDesativado.Cd_Produto,")
        strSQL.AppendLine("       TanqueDesativado.Cd_SisTubulacao,")
        strSQL.AppendLine("       TanqueDesativado.Ic_Sincronizado,")
        strSQL.AppendLine("       TanqueDesativado.Qt_Capacidade")
        strSQL.AppendLine("FROM   TanqueDesativado")
        '
        Dim bolWhere As Boolean
        '
        If CdPessoaUsuaria <> 0 Then
            If Not bolWhere Then
                strSQL.AppendLine("WHERE    ")
                bolWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TanqueDesativado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtDesativacao <> Nothing Then
            If Not bolWhere Then
                strSQL.AppendLine("WHERE    ")
                bolWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TanqueDesativado.Dt_Desativacao=@DtDesativacao")
        End If
        If NoTanque <> 0 Then
            If Not bolWhere Then
                strSQL.AppendLine("WHERE    ")
                bolWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TanqueDesativado.No_Tanque=@NoTanque")
        End If
        ' 
        Return strSQL.ToString()
    End Function

    ''' <summary>
    ''' Comando SQL para obter o no Checksun de TanqueDesativado
    ''' </summary>
    ''' <returns>String com o comando SQL</returns>
    ''' <remarks></remarks>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DtDesativacao As Date, ByRef NoTanque As Integer
													 ) As String
        ' Returns BINARY_CHECKSUM(*) taken over TanqueDesativado's own columns, with the same
        ' filters as the select builders.
        Dim strSQL As New StringBuilder()
        '
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   TanqueDesativado")
        '
        Dim bolWhere As Boolean
        '
        If CdPessoaUsuaria <> 0 Then
            If Not bolWhere Then
                strSQL.AppendLine("WHERE    ")
                bolWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TanqueDesativado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtDesativacao <> Nothing Then
            If Not bolWhere Then
                strSQL.AppendLine("WHERE    ")
                bolWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TanqueDesativado.Dt_Desativacao=@DtDesativacao")
        End If
        If NoTanque <> 0 Then
            If Not bolWhere Then
                strSQL.AppendLine("WHERE    ")
                bolWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TanqueDesativado.No_Tanque=@NoTanque")
        End If
        ' 
        Return strSQL.ToString()
    End Function

    ''' <summary>
    ''' Gera o código SQL para inserir os dados de TanqueDesativado
    ''' </summary>
    ''' <returns>String com o código SQL</returns>
    ''' <remarks></remarks>
    Friend Shared Function _consultarSQLInsert() As String
        ' The column list and the VALUES list follow the same order with matching @ names.
        ' No_CheckSumPAF is not set here, so the record checksum update has to run after the
        ' insert before the stored value reflects the new row's columns.
        Dim strSQL As New StringBuilder()
        '
        strSQL.AppendLine("INSERT INTO TanqueDesativado")
        strSQL.AppendLine("           (Cd_PessoaUsuaria")
        strSQL.AppendLine("           ,Dt_Desativacao")
        strSQL.AppendLine("           ,No_Tanque")
        strSQL.AppendLine("           ,Cd_Produto")
        strSQL.AppendLine("           ,Cd_SisTubulacao")
        strSQL.AppendLine("           ,Ic_Sincronizado")
        strSQL.AppendLine("           ,Qt_Capacidade)")
        strSQL.AppendLine("VALUES")
        strSQL.AppendLine("           (@Cd_PessoaUsuaria")
        strSQL.AppendLine("           ,@Dt_Desativacao")
        strSQL.AppendLine("           ,@No_Tanque")
        strSQL.AppendLine("           ,@Cd_Produto")
        strSQL.AppendLine("           ,@Cd_SisTubulacao")
        strSQL.AppendLine("           ,@Ic_Sincronizado")
        strSQL.AppendLine("           ,@Qt_Capacidade)")
        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Gera o código SQL para atualizar os dados de TanqueDesativado
    ''' </summary>
    ''' <returns>String com o código SQL</returns>
    ''' <remarks></remarks>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Changes exactly the four columns that the per-row checksum covers and leaves the three
        ' key columns as they are. When any of these values changes,
        ' _selectUpDateCheckSumDeRegistroPAFSQL must run afterwards for the record validation to
        ' return 0 again.
        Dim strSQL As New StringBuilder()
        '
        strSQL.AppendLine("Update TanqueDesativado")
        strSQL.AppendLine("SET    Cd_Produto = @Cd_Produto")
        strSQL.AppendLine("      ,Cd_SisTubulacao = @Cd_SisTubulacao")
        strSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        strSQL.AppendLine("      ,Qt_Capacidade = @Qt_Capacidade")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Dt_Desativacao = @Dt_Desativacao")
        strSQL.AppendLine("       And No_Tanque = @No_Tanque")
        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Gera o código SQL para apagar os dados de TanqueDesativado
    ''' </summary>
    ''' <returns>String com o código SQL</returns>
    ''' <remarks></remarks>
    Friend Shared Function _consultarSQLDelete() As String
        ' Removes the rows that match all three key columns. The stored row count in
        ' CheckSumTabela keeps its old value until the table checksum update runs again.
        Dim strSQL As New StringBuilder()
        '
        strSQL.AppendLine("DELETE ")
        strSQL.AppendLine("FROM   TanqueDesativado")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Dt_Desativacao = @Dt_Desativacao")
        strSQL.AppendLine("       And No_Tanque = @No_Tanque")
        ' 
        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Update CheckSum
    ''' </summary>
    ''' <returns>String com o código SQL</returns>
    ''' <remarks></remarks>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        ' Sets No_CheckSumPAF from a fixed leading string plus Cd_Produto, Cd_SisTubulacao,
        ' Ic_Sincronizado and Qt_Capacidade. The key columns are not part of it, so two records
        ' with the same four values get the same checksum. Changing only Ic_Sincronizado still
        ' changes the expected value.
        Dim strSQL As New StringBuilder()
        '
        strSQL.AppendLine("Update TanqueDesativado")
        strSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Produto")
        strSQL.AppendLine("      ,Cd_SisTubulacao")
        strSQL.AppendLine("      ,Ic_Sincronizado")
        strSQL.AppendLine("      ,Qt_Capacidade)")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Dt_Desativacao = @Dt_Desativacao")
        strSQL.AppendLine("       And No_Tanque = @No_Tanque")
        '
        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Update CheckSum
    ''' </summary>
    ''' <returns>String com o código SQL</returns>
    ''' <remarks></remarks>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        ' Stores the full TanqueDesativado row count in the CheckSumTabela row named
        ' TanqueDesativado; if that row is missing, nothing changes. Example: 4 deactivated tanks
        ' store 4.
        Dim strSQL As New StringBuilder()
        '
        strSQL.AppendLine("UPDATE CheckSumTabela")
        strSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TanqueDesativado)")
        strSQL.AppendLine("WHERE  Nm_Tabela = 'TanqueDesativado'")
        '
        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Validar CheckSum
    ''' </summary>
    ''' <returns>String com o código SQL</returns>
    ''' <remarks></remarks>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        ' Returns the current row count minus the stored count, which is 0 when they agree; for
        ' example, 5 rows against a stored 4 give 1. The subquery has no IsNull, so a missing
        ' CheckSumTabela row makes the result NULL instead of the full count.
        Dim strSQL As New StringBuilder()
        '
        strSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        strSQL.AppendLine("                             FROM   CheckSumTabela")
        strSQL.AppendLine("                            WHERE  Nm_Tabela = 'TanqueDesativado') As Qt_DiferencaCheckSum")
        strSQL.AppendLine("FROM TanqueDesativado")
        '
        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Validar CheckSum
    ''' </summary>
    ''' <returns>String com o código SQL</returns>
    ''' <remarks></remarks>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        ' Subtracts the freshly computed checksum from the stored No_ChecksumPAF with no ABS or
        ' IsNull. A match gives 0, a NULL stored value gives NULL, and a key that finds nothing
        ' returns no row.
        Dim strSQL As New StringBuilder()
        '
        strSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Produto")
        strSQL.AppendLine("      ,Cd_SisTubulacao")
        strSQL.AppendLine("      ,Ic_Sincronizado")
        strSQL.AppendLine("      ,Qt_Capacidade)")
        strSQL.AppendLine("FROM   TanqueDesativado")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Dt_Desativacao = @Dt_Desativacao")
        strSQL.AppendLine("       And No_Tanque = @No_Tanque")
        '
        Return strSQL.ToString
    End Function


End Class
