' Builds the SQL command texts for the LayOutCamposNotaFiscalSaida table and returns them as
' strings, without running anything. The SELECT builders add an optional filter on the user code
' and on the field name, and the caller must bind @CdPessoaUsuaria and @NmCampo. The INSERT,
' UPDATE and DELETE texts key rows by Cd_PessoaUsuaria plus Nm_Campo and use the underscored names
' @Cd_PessoaUsuaria and @Nm_Campo. Two pairs of PAF queries each store a value and later check it:
' one per row (No_CheckSumPAF) and one per table (a row count kept in CheckSumTabela).
Imports BriviLio.Valor.Comum
Imports System.Text

Friend Class LayOutCamposNotaFiscalSaidaDALSQL

    ''' <summary>
    ''' Returns an empty string, because the builder is never appended to.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder
        Return sql.ToString()
    End Function

    ''' <summary>
    ''' With defaults of 0 and "", no WHERE clause is emitted and every row is returned. Each column
    ''' is followed by BINARY_CHECKSUM(*) as No_CheckSum, which changes when any column of the row
    ''' changes.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0,
                                               Optional ByVal NmCampo As String = "") As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       LayOutCamposNotaFiscalSaida.Cd_PessoaUsuaria,")
        sql.AppendLine("       LayOutCamposNotaFiscalSaida.Ic_Sincronizado,")
        sql.AppendLine("       LayOutCamposNotaFiscalSaida.Nm_Campo,")
        sql.AppendLine("       LayOutCamposNotaFiscalSaida.Qt_Caracter,")
        sql.AppendLine("       LayOutCamposNotaFiscalSaida.Qt_DistanciaEsquerdaEmMilimetro,")
        sql.AppendLine("       LayOutCamposNotaFiscalSaida.Qt_DistanciaTopoEmMilimetro,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LayOutCamposNotaFiscalSaida")

        ' Starts False, so the first filter that applies writes WHERE and any later one writes
        ' And. For example, CdPessoaUsuaria = 5 and NmCampo = "LOGO" give "WHERE
        ' Cd_PessoaUsuaria=@CdPessoaUsuaria And Upper(Nm_Campo) Like @NmCampo".
        Dim _tem_where As Boolean

        ' For an Integer, comparing with Nothing is comparing with 0, so a user code of 0 means no
        ' filter on the user.
        If CdPessoaUsuaria <> Nothing Then
            If Not _tem_where Then
                sql.AppendLine("WHERE    ")
                _tem_where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LayOutCamposNotaFiscalSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' NmCampo must not be Nothing, since Trim is called on it; text of only blanks counts as
        ' no filter.
        If NmCampo.Trim <> "" Then
            If Not _tem_where Then
                sql.AppendLine("WHERE    ")
                _tem_where = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Only the column is uppercased, and the parameter value is used as given, so any LIKE
            ' wildcards and the letter case of the pattern come from the caller.
            sql.AppendLine("Upper(LayOutCamposNotaFiscalSaida.Nm_Campo) Like @NmCampo")
        End If

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but both arguments are required; they are
    ''' only read, so passing them ByRef changes nothing.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                           ByRef NmCampo As String) As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       LayOutCamposNotaFiscalSaida.Cd_PessoaUsuaria,")
        sql.AppendLine("       LayOutCamposNotaFiscalSaida.Ic_Sincronizado,")
        sql.AppendLine("       LayOutCamposNotaFiscalSaida.Nm_Campo,")
        sql.AppendLine("       LayOutCamposNotaFiscalSaida.Qt_Caracter,")
        sql.AppendLine("       LayOutCamposNotaFiscalSaida.Qt_DistanciaEsquerdaEmMilimetro,")
        sql.AppendLine("       LayOutCamposNotaFiscalSaida.Qt_DistanciaTopoEmMilimetro,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LayOutCamposNotaFiscalSaida")

        Dim _tem_where As Boolean

        If CdPessoaUsuaria <> Nothing Then
            If Not _tem_where Then
                sql.AppendLine("WHERE    ")
                _tem_where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LayOutCamposNotaFiscalSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NmCampo.Trim <> "" Then
            If Not _tem_where Then
                sql.AppendLine("WHERE    ")
                _tem_where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(LayOutCamposNotaFiscalSaida.Nm_Campo) Like @NmCampo")
        End If

        Return sql.ToString
    End Function


    ''' <summary>
    ''' Same filters as the other SELECT builders but without the No_CheckSum column, so the caller
    ''' gets only the stored fields.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                            ByRef NmCampo As String) As String
        Dim sql As New StringBuilder


        sql.AppendLine("SELECT ")
        sql.AppendLine("       LayOutCamposNotaFiscalSaida.Cd_PessoaUsuaria,")
        sql.AppendLine("       LayOutCamposNotaFiscalSaida.Ic_Sincronizado,")
        sql.AppendLine("       LayOutCamposNotaFiscalSaida.Nm_Campo,")
        sql.AppendLine("       LayOutCamposNotaFiscalSaida.Qt_Caracter,")
        sql.AppendLine("       LayOutCamposNotaFiscalSaida.Qt_DistanciaEsquerdaEmMilimetro,")
        sql.AppendLine("       LayOutCamposNotaFiscalSaida.Qt_DistanciaTopoEmMilimetro")
        sql.AppendLine("FROM   LayOutCamposNotaFiscalSaida")

        Dim _tem_where As Boolean

        If CdPessoaUsuaria <> Nothing Then
            If Not _tem_where Then
                sql.AppendLine("WHERE    ")
                _tem_where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LayOutCamposNotaFiscalSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NmCampo.Trim <> "" Then
            If Not _tem_where Then
                sql.AppendLine("WHERE    ")
                _tem_where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(LayOutCamposNotaFiscalSaida.Nm_Campo) Like @NmCampo")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the row checksum for the filtered rows. A caller can compare it with a
    ''' No_CheckSum read earlier to see whether a row changed since then.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                                     ByRef NmCampo As String) As String
        Dim sql As New StringBuilder


        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LayOutCamposNotaFiscalSaida")

        Dim _tem_where As Boolean

        If CdPessoaUsuaria <> Nothing Then
            If Not _tem_where Then
                sql.AppendLine("WHERE    ")
                _tem_where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LayOutCamposNotaFiscalSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NmCampo.Trim <> "" Then
            If Not _tem_where Then
                sql.AppendLine("WHERE    ")
                _tem_where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(LayOutCamposNotaFiscalSaida.Nm_Campo) Like @NmCampo")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Binds the underscored parameter names, unlike the SELECT builders, so the same parameter set
    ''' cannot serve both.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO LayOutCamposNotaFiscalSaida")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Nm_Campo")
        sql.AppendLine("           ,Qt_Caracter")
        sql.AppendLine("           ,Qt_DistanciaEsquerdaEmMilimetro")
        sql.AppendLine("           ,Qt_DistanciaTopoEmMilimetro)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Nm_Campo")
        sql.AppendLine("           ,@Qt_Caracter")
        sql.AppendLine("           ,@Qt_DistanciaEsquerdaEmMilimetro")
        sql.AppendLine("           ,@Qt_DistanciaTopoEmMilimetro)")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Nm_Campo and Cd_PessoaUsuaria form the key here, so neither can be changed through this
    ''' statement.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder


        sql.AppendLine("Update LayOutCamposNotaFiscalSaida")
        sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Qt_Caracter = @Qt_Caracter")
        sql.AppendLine("      ,Qt_DistanciaEsquerdaEmMilimetro = @Qt_DistanciaEsquerdaEmMilimetro")
        sql.AppendLine("      ,Qt_DistanciaTopoEmMilimetro = @Qt_DistanciaTopoEmMilimetro")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Nm_Campo = @Nm_Campo")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Removes at most the rows matching both key parts.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder


        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   LayOutCamposNotaFiscalSaida")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Nm_Campo = @Nm_Campo")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Stores a checksum of a fixed literal and four data columns. The key columns are left out, so
    ''' renaming a field does not change it. The literal and column list must stay identical to
    ''' _selectValidarCheckSumDeRegistroPAFSQL, or every row will fail validation.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Update LayOutCamposNotaFiscalSaida")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        sql.AppendLine("      ,Qt_Caracter")
        sql.AppendLine("      ,Qt_DistanciaEsquerdaEmMilimetro")
        sql.AppendLine("      ,Qt_DistanciaTopoEmMilimetro)")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Nm_Campo = @Nm_Campo")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Stores the current row count, not a hash, as the table's check value. Run it after inserts
    ''' or deletes, or the table validation will report a difference. If CheckSumTabela has no row
    ''' for this table, it updates nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM LayOutCamposNotaFiscalSaida)")
        sql.AppendLine("WHERE  Nm_Tabela = 'LayOutCamposNotaFiscalSaida'")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Returns current count minus stored count. For example, 12 rows against a stored 12 gives 0,
    ''' and after one unrecorded delete gives -1. If no stored row exists, the subquery is NULL and
    ''' so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'LayOutCamposNotaFiscalSaida') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   LayOutCamposNotaFiscalSaida")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Returns 0 for a row whose four columns are unchanged since the last stored-checksum update;
    ''' any nonzero value means they differ. A NULL No_CheckSumPAF yields NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        sql.AppendLine("      ,Qt_Caracter")
        sql.AppendLine("      ,Qt_DistanciaEsquerdaEmMilimetro")
        sql.AppendLine("      ,Qt_DistanciaTopoEmMilimetro)")
        sql.AppendLine("FROM   LayOutCamposNotaFiscalSaida")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Nm_Campo = @Nm_Campo")

        Return sql.ToString()
    End Function

End Class
