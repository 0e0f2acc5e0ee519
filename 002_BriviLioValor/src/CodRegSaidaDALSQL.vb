''' <summary>
''' Builds, as plain strings, the SQL statements the data layer runs against the CodRegSaida table:
''' filtered selects, an insert, a key-based update and delete, and the statements that store and
''' check the table-level PAF row count in CheckSumTabela. Each shared function starts a fresh
''' StringBuilder, appends fixed lines and returns the text, so calls share no state and nothing
''' runs against the database here. The four select builders share one filter rule, adding a
''' condition only for arguments that differ from their defaults. Every @ parameter is left for the
''' caller to bind under the exact name used in that statement. Update and delete address rows by
''' the four key columns Cd_Cfop, Cd_PessoaUsuaria, Tp_Produto and Tp_Recebimento.
''' </summary>
Friend Class CodRegSaidaDALSQL

#Region "Select Identificador"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql As New System.Text.StringBuilder

        Return sql.ToString()

    End Function

#End Region

#Region "Select"

    ''' <summary>
    ''' Optional Integer and Byte parameters default to Nothing, which for these value types is 0,
    ''' so a 0 argument adds no condition and a stored 0 cannot be filtered for. CdCfop defaults to
    ''' an empty string and is trimmed before the test, so a blank or whitespace-only code also
    ''' means no filter. Passing Nothing for CdCfop makes the Trim call throw.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCfop As String = "", _
                                               Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
                                               Optional ByVal TpProduto As Byte = Nothing, _
                                               Optional ByVal TpRecebimento As Byte = Nothing) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       CodRegSaida.Cd_Cfop,")
        sql.AppendLine("       CodRegSaida.Cd_CodIntegrado,")
        sql.AppendLine("       CodRegSaida.Cd_Contabil,")
        sql.AppendLine("       CodRegSaida.Cd_PessoaUsuaria,")
        sql.AppendLine("       CodRegSaida.Ic_Sincronizado,")
        sql.AppendLine("       CodRegSaida.Nm_DescProduto,")
        sql.AppendLine("       CodRegSaida.Nm_DescRecebimento,")
        sql.AppendLine("       CodRegSaida.Tp_Produto,")
        sql.AppendLine("       CodRegSaida.Tp_Recebimento,")
        ' BINARY_CHECKSUM(*) is computed over the whole row, not only the columns listed above. A
        ' caller can compare No_CheckSum from two reads to tell whether the row changed in
        ' between, though equal checksums are not proof, since different rows can share one.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   CodRegSaida")

        ' flWhere starts False, so the first filter that applies writes WHERE and each later one
        ' writes And, every fragment on its own line. Example: CdCfop "", CdPessoaUsuaria 7,
        ' TpProduto 2 and TpRecebimento 0 give WHERE, Cd_PessoaUsuaria=@CdPessoaUsuaria, And,
        ' Tp_Produto=@TpProduto, with no Tp_Recebimento condition. With all four at their
        ' defaults, no WHERE is written and every row of the table is returned.
        Dim flWhere As Boolean

        If CdCfop.Trim <> "" Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Only the column is uppercased, so a case-insensitive match needs the caller to bind
            ' an uppercase value. Any % or _ wildcards must also be part of the bound value,
            ' because none are added here. Filter placeholders have no underscore (@CdCfop),
            ' unlike the insert, update and delete ones (@Cd_Cfop), so binding code must use the
            ' names of the statement it actually runs.
            sql.AppendLine("Upper(CodRegSaida.Cd_Cfop) Like @CdCfop")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CodRegSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' TpProduto is a Byte, so its Nothing is 0 as well; only values 1 to 255 add this
        ' condition. The same holds for TpRecebimento below.
        If TpProduto <> Nothing Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CodRegSaida.Tp_Produto=@TpProduto")
        End If

        If TpRecebimento <> Nothing Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CodRegSaida.Tp_Recebimento=@TpRecebimento")
        End If

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Produces exactly the same text as _consultarSQLSelect under the same zero and blank rules,
    ''' but every argument is required. The ByRef arguments are only read, so the caller's variables
    ''' are never changed.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdCfop As String, _
                                           ByRef CdPessoaUsuaria As Integer, _
                                           ByRef TpProduto As Byte, _
                                           ByRef TpRecebimento As Byte) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       CodRegSaida.Cd_Cfop,")
        sql.AppendLine("       CodRegSaida.Cd_CodIntegrado,")
        sql.AppendLine("       CodRegSaida.Cd_Contabil,")
        sql.AppendLine("       CodRegSaida.Cd_PessoaUsuaria,")
        sql.AppendLine("       CodRegSaida.Ic_Sincronizado,")
        sql.AppendLine("       CodRegSaida.Nm_DescProduto,")
        sql.AppendLine("       CodRegSaida.Nm_DescRecebimento,")
        sql.AppendLine("       CodRegSaida.Tp_Produto,")
        sql.AppendLine("       CodRegSaida.Tp_Recebimento,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   CodRegSaida")

        Dim flWhere As Boolean

        If CdCfop.Trim <> "" Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(CodRegSaida.Cd_Cfop) Like @CdCfop")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CodRegSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If TpProduto <> Nothing Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CodRegSaida.Tp_Produto=@TpProduto")
        End If

        If TpRecebimento <> Nothing Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CodRegSaida.Tp_Recebimento=@TpRecebimento")
        End If

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Uses the same filters as the other selects but returns no No_CheckSum column, and
    ''' Cd_PessoaUsuaria comes first. Code that reads these results by column index rather than by
    ''' name must follow this order, not the one used by _consultarSQLSelect.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCfop As String, _
                                            ByRef CdPessoaUsuaria As Integer, _
                                            ByRef TpProduto As Byte, _
                                            ByRef TpRecebimento As Byte) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       CodRegSaida.Cd_PessoaUsuaria,")
        sql.AppendLine("       CodRegSaida.Cd_Cfop,")
        sql.AppendLine("       CodRegSaida.Cd_CodIntegrado,")
        sql.AppendLine("       CodRegSaida.Cd_Contabil,")
        sql.AppendLine("       CodRegSaida.Ic_Sincronizado,")
        sql.AppendLine("       CodRegSaida.Nm_DescProduto,")
        sql.AppendLine("       CodRegSaida.Nm_DescRecebimento,")
        sql.AppendLine("       CodRegSaida.Tp_Produto,")
        sql.AppendLine("       CodRegSaida.Tp_Recebimento")
        sql.AppendLine("FROM   CodRegSaida")

        Dim flWhere As Boolean

        If CdCfop.Trim <> "" Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(CodRegSaida.Cd_Cfop) Like @CdCfop")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CodRegSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If TpProduto <> Nothing Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CodRegSaida.Tp_Produto=@TpProduto")
        End If

        If TpRecebimento <> Nothing Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CodRegSaida.Tp_Recebimento=@TpRecebimento")
        End If

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Selects only the row checksum under the same filters. A caller holding a No_CheckSum from an
    ''' earlier select can re-read just this value and compare it to detect a concurrent change.
    ''' With no filter active, it returns one checksum per row of the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCfop As String, _
                                                     ByRef CdPessoaUsuaria As Integer, _
                                                     ByRef TpProduto As Byte, _
                                                     ByRef TpRecebimento As Byte) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   CodRegSaida")

        Dim flWhere As Boolean

        If CdCfop.Trim <> "" Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(CodRegSaida.Cd_Cfop) Like @CdCfop")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CodRegSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If TpProduto <> Nothing Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CodRegSaida.Tp_Produto=@TpProduto")
        End If

        If TpRecebimento <> Nothing Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CodRegSaida.Tp_Recebimento=@TpRecebimento")
        End If

        Return sql.ToString()

    End Function

#End Region

#Region "Insert"

    ''' <summary>
    ''' Inserts one row, taking all nine columns from parameters named after the columns,
    ''' underscores included. No_CheckSumPAF is not written here, so the row carries whatever value
    ''' the table assigns it by default.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("INSERT INTO CodRegSaida")
        sql.AppendLine("           (Cd_Cfop")
        sql.AppendLine("           ,Cd_CodIntegrado")
        sql.AppendLine("           ,Cd_Contabil")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Nm_DescProduto")
        sql.AppendLine("           ,Nm_DescRecebimento")
        sql.AppendLine("           ,Tp_Produto")
        sql.AppendLine("           ,Tp_Recebimento)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_Cfop")
        sql.AppendLine("           ,@Cd_CodIntegrado")
        sql.AppendLine("           ,@Cd_Contabil")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Nm_DescProduto")
        sql.AppendLine("           ,@Nm_DescRecebimento")
        sql.AppendLine("           ,@Tp_Produto")
        sql.AppendLine("           ,@Tp_Recebimento)")

        Return sql.ToString()

    End Function

#End Region

#Region "Update"

    ''' <summary>
    ''' Only the five descriptive columns are changed. The four key columns appear only in WHERE, so
    ''' changing a key value needs a delete followed by an insert. A key that matches no row updates
    ''' nothing and raises no error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Update CodRegSaida")
        sql.AppendLine("SET    Cd_CodIntegrado = @Cd_CodIntegrado")
        sql.AppendLine("      ,Cd_Contabil = @Cd_Contabil")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Nm_DescProduto = @Nm_DescProduto")
        sql.AppendLine("      ,Nm_DescRecebimento = @Nm_DescRecebimento")
        sql.AppendLine("WHERE  Cd_Cfop = @Cd_Cfop")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Tp_Produto = @Tp_Produto")
        sql.AppendLine("       And Tp_Recebimento = @Tp_Recebimento")

        Return sql.ToString()

    End Function

#End Region

#Region "Delete"

    ''' <summary>
    ''' Deletes the rows that match all four key values. Cd_Cfop is compared with = here, not with
    ''' LIKE as in the selects, so the exact stored code must be bound, with no wildcards and no
    ''' case folding.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   CodRegSaida")
        sql.AppendLine("WHERE  Cd_Cfop = @Cd_Cfop")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Tp_Produto = @Tp_Produto")
        sql.AppendLine("       And Tp_Recebimento = @Tp_Recebimento")

        Return sql.ToString()

    End Function

#End Region

#Region "Up-Date Registro PAF"

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Update CodRegSaida")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_CodIntegrado")
        sql.AppendLine("      ,Cd_Contabil")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,Nm_DescProduto")
        sql.AppendLine("      ,Nm_DescRecebimento")
        sql.AppendLine("WHERE  Cd_Cfop = @Cd_Cfop")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Tp_Produto = @Tp_Produto")
        sql.AppendLine("       And Tp_Recebimento = @Tp_Recebimento")

        Return sql.ToString

    End Function

#End Region

#Region "Up-Date CheckSum de Tabela PAF"

    ''' <summary>
    ''' Stores the table's current row count as No_CheckSum in the CheckSumTabela row whose
    ''' Nm_Tabela is 'CodRegSaida'; if that row does not exist, nothing is written. It has to run
    ''' after inserts and deletes for the validation query below to report no difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM CodRegSaida)")
        sql.AppendLine("WHERE  Nm_Tabela = 'CodRegSaida'")

        Return sql.ToString

    End Function

#End Region

#Region "Validar CheckSum de Tabela PAF"

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sql As New System.Text.StringBuilder

        ' Returns the current row count minus the stored count as Qt_DiferencaCheckSum. Example: a
        ' stored 40 with 42 rows now gives 2, and one unrecorded delete from 40 gives -1; 0 means
        ' the counts agree. If CheckSumTabela has no 'CodRegSaida' row, the subquery yields NULL
        ' and so does the difference.
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'CodRegSaida') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   CodRegSaida")

        Return sql.ToString

    End Function

#End Region

#Region "Validar CheckSum de Registro PAF"

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_CodIntegrado")
        sql.AppendLine("      ,Cd_Contabil")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,Nm_DescProduto")
        sql.AppendLine("      ,Nm_DescRecebimento")
        sql.AppendLine("WHERE  Cd_Cfop = @Cd_Cfop")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Tp_Produto = @Tp_Produto")
        sql.AppendLine("       And Tp_Recebimento = @Tp_Recebimento")

        Return sql.ToString

    End Function

#End Region

End Class
