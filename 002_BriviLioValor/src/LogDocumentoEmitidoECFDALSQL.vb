' Builds the SQL Server command texts for the LogDocumentoEmitidoECF table, with a key of
' Cd_PessoaUsuaria, Dt_Emissao, No_COO and No_Impressora. The SELECT builders add a WHERE
' condition only for arguments that differ from their type's default. The INSERT, UPDATE and
' DELETE texts are fixed and use underscore-named parameters. Two further UPDATE texts keep
' integrity values current. One recomputes No_ChecksumPAF for one row from its stored columns. The
' other writes a row count into this table's entry in CheckSumTabela. The caller runs both after a
' row has been written.
Imports System.Text

''' <summary>
''' Classe que irá conter as procedures de manipulação de dados com SQL
''' </summary> 
Class LogDocumentoEmitidoECFDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim _sqlSelect As New StringBuilder

        Return _sqlSelect.ToString()

    End Function

    ''' <summary>
    ''' Builds a filtered SELECT of all fifteen columns plus BINARY_CHECKSUM(*) As No_CheckSum,
    ''' computed over every column. That includes Ic_Sincronizado and No_ChecksumPAF, so a change to
    ''' either also changes this value. Arguments left at their defaults add no condition.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = 0,
                                               Optional DtEmissao As Date = Nothing,
                                               Optional NoCOO As Integer = 0,
                                               Optional NoImpressora As Byte = 0) As String

        Dim _sqlSelect As New StringBuilder

        _sqlSelect.AppendLine("SELECT ")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Cd_PessoaUsuaria,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Ds_TipoDocumento,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Dt_Emissao,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Dt_Fim,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Dt_Inicio,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Ic_Sangria,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Ic_Sincronizado,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Ic_Suprimento,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.No_ChecksumPAF,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.No_ContadorCDC,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.No_ContadorGNF,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.No_ContadorGRG,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.No_COO,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.No_Impressora,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Vl_Documento,")
        _sqlSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sqlSelect.AppendLine("FROM   LogDocumentoEmitidoECF")

        ' Same WHERE/And switch as in the other builders: the first active filter opens the clause
        ' and each later one is prefixed with And.
        Dim _and As Boolean

        If CdPessoaUsuaria <> 0 Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LogDocumentoEmitidoECF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' Nothing for a Date is Date.MinValue, so only a real date adds the Dt_Emissao test. The
        ' comparison is exact equality, so a time part in the parameter must match the stored
        ' value.
        If DtEmissao <> Nothing Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LogDocumentoEmitidoECF.Dt_Emissao=@DtEmissao")
        End If

        ' Zero means "no filter", so a document whose No_COO is 0 cannot be selected by this
        ' argument.
        If NoCOO <> 0 Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LogDocumentoEmitidoECF.No_COO=@NoCOO")
        End If

        ' NoImpressora is a Byte (0 to 255), and 0 is the "no filter" marker, so printer number 0
        ' cannot be used as a filter.
        If NoImpressora <> 0 Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LogDocumentoEmitidoECF.No_Impressora=@NoImpressora")
        End If

        ' For example, CdPessoaUsuaria = 3, DtEmissao left as Nothing, NoCOO = 120 and
        ' NoImpressora = 1 give WHERE with the Cd_PessoaUsuaria test, then And No_COO=@NoCOO, then
        ' And No_Impressora=@NoImpressora. The caller binds those three non-underscore parameters.
        Return _sqlSelect.ToString()

    End Function

    ''' <summary>
    ''' Returns the same text as _consultarSQLSelect for the same values. The ByRef arguments are
    ''' read but never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                           ByRef DtEmissao As Date,
                                           ByRef NoCOO As Integer,
                                           ByRef NoImpressora As Byte) As String

        Dim _sqlSelect As New StringBuilder

        _sqlSelect.AppendLine("SELECT ")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Cd_PessoaUsuaria,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Ds_TipoDocumento,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Dt_Emissao,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Dt_Fim,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Dt_Inicio,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Ic_Sangria,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Ic_Sincronizado,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Ic_Suprimento,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.No_ChecksumPAF,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.No_ContadorCDC,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.No_ContadorGNF,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.No_ContadorGRG,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.No_COO,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.No_Impressora,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Vl_Documento,")
        _sqlSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sqlSelect.AppendLine("FROM   LogDocumentoEmitidoECF")

        Dim _and As Boolean

        If CdPessoaUsuaria <> 0 Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LogDocumentoEmitidoECF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtEmissao <> Nothing Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LogDocumentoEmitidoECF.Dt_Emissao=@DtEmissao")
        End If

        If NoCOO <> 0 Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LogDocumentoEmitidoECF.No_COO=@NoCOO")
        End If

        If NoImpressora <> 0 Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LogDocumentoEmitidoECF.No_Impressora=@NoImpressora")
        End If

        Return _sqlSelect.ToString()

    End Function

    ''' <summary>
    ''' Same filters, but the column list stops at Vl_Documento and has no No_CheckSum column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                            ByRef DtEmissao As Date,
                                            ByRef NoCOO As Integer,
                                            ByRef NoImpressora As Byte) As String

        Dim _sqlSelect As New StringBuilder

        _sqlSelect.AppendLine("SELECT ")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Cd_PessoaUsuaria,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Ds_TipoDocumento,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Dt_Emissao,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Dt_Fim,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Dt_Inicio,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Ic_Sangria,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Ic_Sincronizado,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Ic_Suprimento,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.No_ChecksumPAF,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.No_ContadorCDC,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.No_ContadorGNF,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.No_ContadorGRG,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.No_COO,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.No_Impressora,")
        _sqlSelect.AppendLine("       LogDocumentoEmitidoECF.Vl_Documento")
        _sqlSelect.AppendLine("FROM   LogDocumentoEmitidoECF")

        Dim _and As Boolean

        If CdPessoaUsuaria <> 0 Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LogDocumentoEmitidoECF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtEmissao <> Nothing Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LogDocumentoEmitidoECF.Dt_Emissao=@DtEmissao")
        End If

        If NoCOO <> 0 Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LogDocumentoEmitidoECF.No_COO=@NoCOO")
        End If

        If NoImpressora <> 0 Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LogDocumentoEmitidoECF.No_Impressora=@NoImpressora")
        End If

        Return _sqlSelect.ToString()

    End Function

    ''' <summary>
    ''' Selects only BINARY_CHECKSUM(*) for the matching rows, for comparison with a No_CheckSum
    ''' read earlier through the full SELECT.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                                     ByRef DtEmissao As Date,
                                                     ByRef NoCOO As Integer,
                                                     ByRef NoImpressora As Byte) As String

        Dim _sqlSelect As New StringBuilder

        _sqlSelect.AppendLine("SELECT ")
        _sqlSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sqlSelect.AppendLine("FROM   LogDocumentoEmitidoECF")

        Dim _and As Boolean

        If CdPessoaUsuaria <> 0 Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LogDocumentoEmitidoECF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtEmissao <> Nothing Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LogDocumentoEmitidoECF.Dt_Emissao=@DtEmissao")
        End If

        If NoCOO <> 0 Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LogDocumentoEmitidoECF.No_COO=@NoCOO")
        End If

        If NoImpressora <> 0 Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LogDocumentoEmitidoECF.No_Impressora=@NoImpressora")
        End If

        Return _sqlSelect.ToString()

    End Function

    ''' <summary>
    ''' Inserts all fifteen columns. No_ChecksumPAF is written from the caller's parameter. The
    ''' per-row recompute below can set it from the stored columns afterwards.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim _sqlInsert As New StringBuilder

        _sqlInsert.AppendLine("INSERT INTO LogDocumentoEmitidoECF")
        _sqlInsert.AppendLine("           (Cd_PessoaUsuaria")
        _sqlInsert.AppendLine("           ,Ds_TipoDocumento")
        _sqlInsert.AppendLine("           ,Dt_Emissao")
        _sqlInsert.AppendLine("           ,Dt_Fim")
        _sqlInsert.AppendLine("           ,Dt_Inicio")
        _sqlInsert.AppendLine("           ,Ic_Sangria")
        _sqlInsert.AppendLine("           ,Ic_Sincronizado")
        _sqlInsert.AppendLine("           ,Ic_Suprimento")
        _sqlInsert.AppendLine("           ,No_ChecksumPAF")
        _sqlInsert.AppendLine("           ,No_ContadorCDC")
        _sqlInsert.AppendLine("           ,No_ContadorGNF")
        _sqlInsert.AppendLine("           ,No_ContadorGRG")
        _sqlInsert.AppendLine("           ,No_COO")
        _sqlInsert.AppendLine("           ,No_Impressora")
        _sqlInsert.AppendLine("           ,Vl_Documento)")
        _sqlInsert.AppendLine("VALUES")
        _sqlInsert.AppendLine("           (@Cd_PessoaUsuaria")
        _sqlInsert.AppendLine("           ,@Ds_TipoDocumento")
        _sqlInsert.AppendLine("           ,@Dt_Emissao")
        _sqlInsert.AppendLine("           ,@Dt_Fim")
        _sqlInsert.AppendLine("           ,@Dt_Inicio")
        _sqlInsert.AppendLine("           ,@Ic_Sangria")
        _sqlInsert.AppendLine("           ,@Ic_Sincronizado")
        _sqlInsert.AppendLine("           ,@Ic_Suprimento")
        _sqlInsert.AppendLine("           ,@No_ChecksumPAF")
        _sqlInsert.AppendLine("           ,@No_ContadorCDC")
        _sqlInsert.AppendLine("           ,@No_ContadorGNF")
        _sqlInsert.AppendLine("           ,@No_ContadorGRG")
        _sqlInsert.AppendLine("           ,@No_COO")
        _sqlInsert.AppendLine("           ,@No_Impressora")
        _sqlInsert.AppendLine("           ,@Vl_Documento)")

        Return _sqlInsert.ToString()

    End Function

    ''' <summary>
    ''' Changes every non-key column, including No_ChecksumPAF from the parameter, and finds the row
    ''' by the four key columns. A key change needs a delete and an insert.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim _sqlUpdate As New StringBuilder

        _sqlUpdate.AppendLine("Update LogDocumentoEmitidoECF")
        _sqlUpdate.AppendLine("SET    Ds_TipoDocumento = @Ds_TipoDocumento")
        _sqlUpdate.AppendLine("      ,Dt_Fim = @Dt_Fim")
        _sqlUpdate.AppendLine("      ,Dt_Inicio = @Dt_Inicio")
        _sqlUpdate.AppendLine("      ,Ic_Sangria = @Ic_Sangria")
        _sqlUpdate.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _sqlUpdate.AppendLine("      ,Ic_Suprimento = @Ic_Suprimento")
        _sqlUpdate.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        _sqlUpdate.AppendLine("      ,No_ContadorCDC = @No_ContadorCDC")
        _sqlUpdate.AppendLine("      ,No_ContadorGNF = @No_ContadorGNF")
        _sqlUpdate.AppendLine("      ,No_ContadorGRG = @No_ContadorGRG")
        _sqlUpdate.AppendLine("      ,Vl_Documento = @Vl_Documento")
        _sqlUpdate.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sqlUpdate.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        _sqlUpdate.AppendLine("       And No_COO = @No_COO")
        _sqlUpdate.AppendLine("       And No_Impressora = @No_Impressora")

        Return _sqlUpdate.ToString()

    End Function

    ''' <summary>
    ''' Deletes by exact match on all four key parameters. It does not touch CheckSumTabela, so the
    ''' count written there changes only when _selectUpDateCheckSumDeTabelaPAFSQL runs again.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim _sqlDelete As New System.Text.StringBuilder

        _sqlDelete.AppendLine("DELETE ")
        _sqlDelete.AppendLine("FROM   LogDocumentoEmitidoECF")
        _sqlDelete.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sqlDelete.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        _sqlDelete.AppendLine("       And No_COO = @No_COO")
        _sqlDelete.AppendLine("       And No_Impressora = @No_Impressora")

        Return _sqlDelete.ToString()

    End Function


    ''' <summary>
    ''' Recomputes No_CheckSumPAF for one row from the values already stored. It must run after that
    ''' row is inserted or updated, because it reads the columns as they are in the table, not the
    ''' parameters of the earlier command.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim _sqlSelect As New System.Text.StringBuilder
        _sqlSelect.AppendLine("Update LogDocumentoEmitidoECF")
        ' A fixed string literal is hashed ahead of the columns, so changing it or the column
        ' order changes every value computed afterwards. Ic_Sincronizado and No_ChecksumPAF itself
        ' are not in the list, so changing the sync flag keeps the value and the column never
        ' feeds its own hash.
        _sqlSelect.AppendLine("SET    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_PessoaUsuaria,Ds_TipoDocumento,Dt_Emissao,Dt_Fim,Dt_Inicio,Ic_Sangria,Ic_Suprimento,No_ContadorCDC,")
        _sqlSelect.AppendLine("                                          No_ContadorGNF,No_ContadorGRG,No_COO,No_Impressora,Vl_Documento)")
        ' Same four-column key as the UPDATE and DELETE texts, only listed in another order. The
        ' caller binds the same four underscore-named parameters.
        _sqlSelect.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sqlSelect.AppendLine("       And No_Impressora = @No_Impressora")
        _sqlSelect.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        _sqlSelect.AppendLine("       And No_COO = @No_COO")

        Return _sqlSelect.ToString()

    End Function

    ''' <summary>
    ''' Updates the one CheckSumTabela row whose Nm_Tabela is the literal table name. If no such row
    ''' exists, the statement affects no rows and raises no error.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim _sqlSelect As New System.Text.StringBuilder
        _sqlSelect.AppendLine("UPDATE CheckSumTabela")
        ' Count(No_COO) counts the rows whose No_COO is not NULL across the whole table, with no
        ' filter by user or printer. For example, after three inserts into an empty table the
        ' stored value is 3.
        _sqlSelect.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(No_COO),0) FROM LogDocumentoEmitidoECF)")
        _sqlSelect.AppendLine("WHERE  Nm_Tabela = 'LogDocumentoEmitidoECF'")

        Return _sqlSelect.ToString()

    End Function


    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim _sqlSelect As New System.Text.StringBuilder


        Return _sqlSelect.ToString()

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim _sqlSelect As New System.Text.StringBuilder


        Return _sqlSelect.ToString()

    End Function

End Class
