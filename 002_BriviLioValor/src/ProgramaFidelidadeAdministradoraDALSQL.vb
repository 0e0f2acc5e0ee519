' Builds the SQL text for reading, inserting, updating and deleting rows of the
' ProgramaFidelidadeAdministradora table, and executes nothing itself. Each function starts from a
' new StringBuilder and returns one statement. Values reach the database only through named
' placeholders, which the caller must bind before running the text. The select builders add a
' condition only for a filter argument that is non-zero or non-blank, so the argument values
' decide which placeholders appear but are never written into the SQL. The selects bind names such
' as @CdPessoaUsuaria, while insert, update and delete use @Cd_PessoaUsuaria, so parameters must
' be named to match the function that built the statement.
Imports System.Text

''' <summary>
''' Has no fields and only Shared functions, so calls share no state and can come in any order.
''' </summary>
Friend Class ProgramaFidelidadeAdministradoraDALSQL

#Region "  Consultar  "

#Region "  Consultar SQLSelectIdentificador  "
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder

        Return sql.ToString
    End Function
#End Region

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdAdministradoraFidelidade As Int32 = 0,
                                                Optional ByVal CdConPag As Int32 = 0,
                                                Optional ByVal CdPessoaUsuaria As Int32 = 0,
                                                Optional ByVal CdProgramaFidelidadeAdministradora As Int32 = 0,
                                                Optional ByVal CdTipoRecebimento As Byte = 0,
                                                Optional ByVal DsSenhaEmpresaUsuariaCripto As String = "",
                                                Optional ByVal NmProgramaFidelidadeAdministradora As String = "",
                                                Optional ByVal NoProtocoloAutorizacao As Int32 = 0) As String
        Dim sql As New StringBuilder
        ' Starts False as the Boolean default. The first active filter writes WHERE and sets it,
        ' and every later filter writes And instead, so the text never holds two WHERE keywords or
        ' a leading And.
        Dim clausulaWhere As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Cd_PessoaUsuaria,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Cd_AdministradoraFidelidade,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Cd_ConPag,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Cd_TipoRecebimento,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Ds_ChaveLoja,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Ds_IP,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Ds_SenhaEmpresaUsuariaCripto,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Ds_Url,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Ic_Sincronizado,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Ic_UtilizaAcumulo,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Ic_UtilizaResgateComoRecebimento,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Nm_ProgramaFidelidadeAdministradora,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.No_Atualizacao,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.No_BDFezAtualizacao,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.No_Porta,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.No_ProtocoloAutorizacao,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Tx_CustoAcumuloFidelidadeAdministradora,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Tx_CustoResgateFidelidadeAdministradora,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Qt_AcumuloPermitidoPorDia,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Qt_AcumuloPermitidoPorMes,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Qt_MaximaDeItemPermitido,")
        ' BINARY_CHECKSUM(*) is the SQL Server function that computes one integer over all columns
        ' of the row. It is returned as No_CheckSum next to the listed columns, so any change to a
        ' column of the row can change this value.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ProgramaFidelidadeAdministradora")

        ' Each filter block follows the same pattern. The keyword is chosen from clausulaWhere,
        ' then the condition follows on its own line, so a new filter must copy the whole block to
        ' keep the WHERE/And sequence valid.
        If CdAdministradoraFidelidade <> 0 Then
            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")
                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProgramaFidelidadeAdministradora.Cd_AdministradoraFidelidade=@CdAdministradoraFidelidade")
        End If
        If CdConPag <> 0 Then
            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")
                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProgramaFidelidadeAdministradora.Cd_ConPag=@CdConPag")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")
                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProgramaFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProgramaFidelidadeAdministradora <> 0 Then
            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")
                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora=@CdProgramaFidelidadeAdministradora")
        End If
        If CdTipoRecebimento <> 0 Then
            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")
                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProgramaFidelidadeAdministradora.Cd_TipoRecebimento=@CdTipoRecebimento")
        End If
        ' Trim makes a string of only spaces count as no filter. Calling Trim on Nothing raises an
        ' exception, so callers that want no filter must pass an empty string, or omit the
        ' argument, rather than Nothing.
        If DsSenhaEmpresaUsuariaCripto.Trim <> "" Then
            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")
                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Only the column side goes through Upper. A case-insensitive match therefore needs
            ' the caller to bind an already uppercased value, and any % or _ wildcards must be
            ' part of that bound value. The argument here only decides whether the condition is
            ' added.
            sql.AppendLine("Upper(ProgramaFidelidadeAdministradora.Ds_SenhaEmpresaUsuariaCripto) Like @DsSenhaEmpresaUsuariaCripto")
        End If
        If NmProgramaFidelidadeAdministradora.Trim <> "" Then
            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")
                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Same Upper/Like rule as above: the bound @NmProgramaFidelidadeAdministradora value
            ' supplies the pattern and its letter case.
            sql.AppendLine("Upper(ProgramaFidelidadeAdministradora.Nm_ProgramaFidelidadeAdministradora) Like @NmProgramaFidelidadeAdministradora")
        End If
        If NoProtocoloAutorizacao <> 0 Then
            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")
                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProgramaFidelidadeAdministradora.No_ProtocoloAutorizacao=@NoProtocoloAutorizacao")
        End If

        Return sql.ToString
    End Function

#Region "  Consultar SQLSelect  "
    ''' <summary>
    ''' Returns the same column list and No_CheckSum as _consultarSQLSelect, filtered only by the
    ''' user code and the program code. These are the same pair that the update and delete
    ''' statements use in their WHERE clauses. The ByRef arguments are only read. Passing 0 for one
    ''' of them drops that condition, and passing 0 for both returns every row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32,
                                            ByRef CdProgramaFidelidadeAdministradora As Int32) As String
        Dim sql As New StringBuilder
        Dim clausulaWhere As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Cd_PessoaUsuaria,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Cd_AdministradoraFidelidade,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Cd_ConPag,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Cd_TipoRecebimento,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Ds_ChaveLoja,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Ds_IP,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Ds_SenhaEmpresaUsuariaCripto,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Ds_Url,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Ic_Sincronizado,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Ic_UtilizaAcumulo,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Ic_UtilizaResgateComoRecebimento,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Nm_ProgramaFidelidadeAdministradora,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.No_Atualizacao,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.No_BDFezAtualizacao,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.No_Porta,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.No_ProtocoloAutorizacao,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Tx_CustoAcumuloFidelidadeAdministradora,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Tx_CustoResgateFidelidadeAdministradora,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Qt_AcumuloPermitidoPorDia,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Qt_AcumuloPermitidoPorMes,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Qt_MaximaDeItemPermitido,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ProgramaFidelidadeAdministradora")

        ' Because this is the first possible filter, it always writes WHERE when active. The And
        ' branch here can only run if more filters are added above it.
        If CdPessoaUsuaria <> 0 Then
            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")
                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProgramaFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProgramaFidelidadeAdministradora <> 0 Then
            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")
                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora=@CdProgramaFidelidadeAdministradora")
        End If

        Return sql.ToString
    End Function
#End Region

#Region "  Consultar ExisteSQLSelect  "
    ''' <summary>
    ''' Builds the same filtered select as _obterSQLSelect but without the No_CheckSum column. The
    ''' zero-means-no-filter rule still holds, so with both keys at 0 it returns every row of the
    ''' table.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdProgramaFidelidadeAdministradora As Int32) As String
        Dim sql As New StringBuilder
        Dim clausulaWhere As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Cd_PessoaUsuaria,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Cd_AdministradoraFidelidade,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Cd_ConPag,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Cd_TipoRecebimento,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Ds_ChaveLoja,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Ds_IP,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Ds_SenhaEmpresaUsuariaCripto,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Ds_Url,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Ic_Sincronizado,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Ic_UtilizaAcumulo,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Ic_UtilizaResgateComoRecebimento,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Nm_ProgramaFidelidadeAdministradora,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.No_Atualizacao,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.No_BDFezAtualizacao,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.No_Porta,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.No_ProtocoloAutorizacao,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Tx_CustoAcumuloFidelidadeAdministradora,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Tx_CustoResgateFidelidadeAdministradora,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Qt_AcumuloPermitidoPorDia,")
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Qt_AcumuloPermitidoPorMes,")
        ' Now the last column in the list, so it has no trailing comma. Adding a column after it
        ' needs a comma added here, or the statement will not parse.
        sql.AppendLine("       ProgramaFidelidadeAdministradora.Qt_MaximaDeItemPermitido")
        sql.AppendLine("FROM   ProgramaFidelidadeAdministradora")

        If CdPessoaUsuaria <> 0 Then
            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")
                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProgramaFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProgramaFidelidadeAdministradora <> 0 Then
            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")
                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora=@CdProgramaFidelidadeAdministradora")
        End If

        Return sql.ToString
    End Function
#End Region

#Region "  Consultar NoCheckSumSQLSelect  "
    ''' <summary>
    ''' Returns only the No_CheckSum value for the rows matching the given keys. BINARY_CHECKSUM(*)
    ''' covers every column of the table whatever else is selected, so for the same row and keys
    ''' this gives the same number as the No_CheckSum column of _obterSQLSelect, at the cost of a
    ''' single column.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32,
                                                ByRef CdProgramaFidelidadeAdministradora As Int32) As String
        Dim sql As New StringBuilder
        Dim clausulaWhere As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ProgramaFidelidadeAdministradora")

        If CdPessoaUsuaria <> 0 Then
            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")
                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProgramaFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProgramaFidelidadeAdministradora <> 0 Then
            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")
                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora=@CdProgramaFidelidadeAdministradora")
        End If

        Return sql.ToString
    End Function
#End Region

#End Region

#Region "  Consultar SQLInsert  "
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO ProgramaFidelidadeAdministradora")
        sql.AppendLine("           (Cd_AdministradoraFidelidade")
        sql.AppendLine("           ,Cd_ConPag")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_ProgramaFidelidadeAdministradora")
        sql.AppendLine("           ,Cd_TipoRecebimento")
        sql.AppendLine("           ,Ds_ChaveLoja")
        sql.AppendLine("           ,Ds_IP")
        sql.AppendLine("           ,Ds_SenhaEmpresaUsuariaCripto")
        sql.AppendLine("           ,Ds_Url")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Ic_UtilizaAcumulo")
        sql.AppendLine("           ,Ic_UtilizaResgateComoRecebimento")
        sql.AppendLine("           ,Nm_ProgramaFidelidadeAdministradora")
        sql.AppendLine("           ,No_BDFezAtualizacao")
        sql.AppendLine("           ,No_Porta")
        sql.AppendLine("           ,No_ProtocoloAutorizacao")
        sql.AppendLine("           ,Tx_CustoAcumuloFidelidadeAdministradora")
        sql.AppendLine("           ,Tx_CustoResgateFidelidadeAdministradora")
        sql.AppendLine("           ,Qt_AcumuloPermitidoPorDia")
        sql.AppendLine("           ,Qt_AcumuloPermitidoPorMes")
        sql.AppendLine("           ,Qt_MaximaDeItemPermitido)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_AdministradoraFidelidade")
        sql.AppendLine("           ,@Cd_ConPag")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_ProgramaFidelidadeAdministradora")
        sql.AppendLine("           ,@Cd_TipoRecebimento")
        sql.AppendLine("           ,@Ds_ChaveLoja")
        sql.AppendLine("           ,@Ds_IP")
        sql.AppendLine("           ,@Ds_SenhaEmpresaUsuariaCripto")
        sql.AppendLine("           ,@Ds_Url")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Ic_UtilizaAcumulo")
        sql.AppendLine("           ,@Ic_UtilizaResgateComoRecebimento")
        sql.AppendLine("           ,@Nm_ProgramaFidelidadeAdministradora")
        sql.AppendLine("           ,@No_BDFezAtualizacao")
        sql.AppendLine("           ,@No_Porta")
        sql.AppendLine("           ,@No_ProtocoloAutorizacao")
        sql.AppendLine("           ,@Tx_CustoAcumuloFidelidadeAdministradora")
        sql.AppendLine("           ,@Tx_CustoResgateFidelidadeAdministradora")
        sql.AppendLine("           ,@Qt_AcumuloPermitidoPorDia")
        sql.AppendLine("           ,@Qt_AcumuloPermitidoPorMes")
        sql.AppendLine("           ,@Qt_MaximaDeItemPermitido)")

        Return sql.ToString
    End Function
#End Region

#Region "  Consultar SQLUpdate  "
    ''' <summary>
    ''' Rewrites every listed column of the rows matching both key placeholders, so the caller must
    ''' bind all of them, including ones that did not change. The two key columns appear only in the
    ''' WHERE clause, so this statement cannot change a row's keys. No_Atualizacao is not set here.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Update ProgramaFidelidadeAdministradora")
        sql.AppendLine("SET    Cd_AdministradoraFidelidade = @Cd_AdministradoraFidelidade")
        sql.AppendLine("      ,Cd_ConPag = @Cd_ConPag")
        sql.AppendLine("      ,Cd_TipoRecebimento = @Cd_TipoRecebimento")
        sql.AppendLine("      ,Ds_ChaveLoja = @Ds_ChaveLoja")
        sql.AppendLine("      ,Ds_IP = @Ds_IP")
        sql.AppendLine("      ,Ds_SenhaEmpresaUsuariaCripto = @Ds_SenhaEmpresaUsuariaCripto")
        sql.AppendLine("      ,Ds_Url = @Ds_Url")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Ic_UtilizaAcumulo = @Ic_UtilizaAcumulo")
        sql.AppendLine("      ,Ic_UtilizaResgateComoRecebimento = @Ic_UtilizaResgateComoRecebimento")
        sql.AppendLine("      ,Nm_ProgramaFidelidadeAdministradora = @Nm_ProgramaFidelidadeAdministradora")
        sql.AppendLine("      ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
        sql.AppendLine("      ,No_Porta = @No_Porta")
        sql.AppendLine("      ,No_ProtocoloAutorizacao = @No_ProtocoloAutorizacao")
        sql.AppendLine("      ,Tx_CustoAcumuloFidelidadeAdministradora = @Tx_CustoAcumuloFidelidadeAdministradora")
        sql.AppendLine("      ,Tx_CustoResgateFidelidadeAdministradora = @Tx_CustoResgateFidelidadeAdministradora")
        sql.AppendLine("      ,Qt_AcumuloPermitidoPorDia = @Qt_AcumuloPermitidoPorDia")
        sql.AppendLine("      ,Qt_AcumuloPermitidoPorMes = @Qt_AcumuloPermitidoPorMes")
        sql.AppendLine("      ,Qt_MaximaDeItemPermitido = @Qt_MaximaDeItemPermitido")
        ' Unlike the select builders, both key conditions are always present, so both
        ' @Cd_PessoaUsuaria and @Cd_ProgramaFidelidadeAdministradora must be bound. A 0 is
        ' compared as a real value and does not widen the match.
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_ProgramaFidelidadeAdministradora = @Cd_ProgramaFidelidadeAdministradora")

        Return sql.ToString
    End Function
#End Region

#Region "  Consultar SQLDelete  "
    ''' <summary>
    ''' Deletes every row matching both keys. Both conditions are fixed in the text, so an unbound
    ''' or 0 key narrows the match rather than removing the condition, and no call can delete more
    ''' than the rows of one key pair.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ProgramaFidelidadeAdministradora")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_ProgramaFidelidadeAdministradora = @Cd_ProgramaFidelidadeAdministradora")

        Return sql.ToString
    End Function
#End Region

#Region " VerificarSeAcumulaBeblue "

    Friend Shared Function _verificarSeAcumulaBeblueSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Select Ds_ChaveLoja")
        sql.AppendLine("From   ProgramaFidelidadeAdministradora")
        sql.AppendLine("Where  Cd_PessoaUsuaria =@CdPessoaUsuaria")
        ' A plain equality on the stored name, with no Upper or Like. Unlike the name filter of
        ' _consultarSQLSelect, whether letter case matters here is left to the column's collation
        ' in the database.
        sql.AppendLine("       And Nm_ProgramaFidelidadeAdministradora = 'BEBLUE'")

        Return sql.ToString
    End Function
#End Region

End Class
