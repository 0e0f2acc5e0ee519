Friend Class CentroDeCustoClienteDALSQL

#Region "Métodos de Consulta de Registros Do Banco de Dados"

    ''' <summary>
    ''' Monta as colunas que identificam inequivocamente o bjeto de negócio
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim myBuffer As New System.Text.StringBuilder

        Return myBuffer.ToString
    End Function
    ''' <summary>
    ''' Consulta de uma ou mais linhas do banco de dados 
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCentroDeCustoCliente As Integer = 0,
                                            Optional ByVal CdCliente As Integer = 0,
                                            Optional ByVal CdPessoaUsuaria As Integer = 0,
                                             Optional ByVal NmCentroDeCustoCliente As String = "",
                                            Optional ByVal NoModoControleFornecimento As Integer = 0) As String
        ' Any mix of the five filters may be given; zero or blank means no filter, so a value of 0
        ' for a code or for NoModoControleFornecimento cannot be searched for, and a call with no
        ' arguments returns every row.
        Dim myBuffer As New System.Text.StringBuilder

        ' Tracks whether WHERE has been written, so the first condition present receives WHERE and
        ' each later one receives And.
        Dim blnWhere As Boolean

        myBuffer.AppendLine("SELECT ")
        myBuffer.AppendLine("       CentroDeCustoCliente.Cd_CentroDeCustoCliente,")
        myBuffer.AppendLine("       CentroDeCustoCliente.Cd_Cliente,")
        myBuffer.AppendLine("       CentroDeCustoCliente.Cd_PessoaUsuaria,")
        myBuffer.AppendLine("       CentroDeCustoCliente.Ic_Sincronizado,")
        myBuffer.AppendLine("       CentroDeCustoCliente.Nm_CentroDeCustoCliente,")
        myBuffer.AppendLine("       CentroDeCustoCliente.No_ModoControleFornecimento,")
        ' No_CheckSum covers only this table, since there are no joins, and uses the same FROM as
        ' _obterNoCheckSumSQLSelect, so both give the same value for the same unchanged row.
        myBuffer.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        myBuffer.AppendLine("FROM   CentroDeCustoCliente")

        If CdCentroDeCustoCliente <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CentroDeCustoCliente.Cd_CentroDeCustoCliente=@CdCentroDeCustoCliente")
        End If
        ' Worked example: CdCliente = 12 and CdPessoaUsuaria = 4 with the rest defaulted skips the
        ' first block, so the text gains WHERE, CentroDeCustoCliente.Cd_Cliente=@CdCliente, And,
        ' CentroDeCustoCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria.
        If CdCliente <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CentroDeCustoCliente.Cd_Cliente=@CdCliente")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CentroDeCustoCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' Trim on a Nothing argument raises NullReferenceException, so callers pass an empty
        ' string to skip this filter; spaces alone also count as blank.
        If NmCentroDeCustoCliente.Trim <> "" Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            ' Only the column is uppercased and no wildcards are added, so the caller's
            ' @NmCentroDeCustoCliente value decides whether this is an exact, prefix or partial
            ' match and whether case is ignored.
            myBuffer.AppendLine("Upper(CentroDeCustoCliente.Nm_CentroDeCustoCliente) Like @NmCentroDeCustoCliente")
        End If
        If NoModoControleFornecimento <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CentroDeCustoCliente.No_ModoControleFornecimento=@NoModoControleFornecimento")
        End If

        Return myBuffer.ToString

    End Function
    ''' <summary>
    ''' Obtem os daos de uma linha do banco de dados
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function _obterSQLSelect(ByRef CdCentroDeCustoCliente As Integer,
                                            ByRef CdCliente As Integer,
                                            ByRef CdPessoaUsuaria As Integer) As String
        ' Each key part becomes a condition only when nonzero, so with all three set the text
        ' matches the same rows that _consultarSQLUpdate and _consultarSQLDelete would touch, a
        ' zero part widens the match, and all three zero returns every row. The arguments are
        ' ByRef but only read.
        Dim myBuffer As New System.Text.StringBuilder

        Dim blnWhere As Boolean

        myBuffer.AppendLine("SELECT ")
        myBuffer.AppendLine("       CentroDeCustoCliente.Cd_CentroDeCustoCliente,")
        myBuffer.AppendLine("       CentroDeCustoCliente.Cd_Cliente,")
        myBuffer.AppendLine("       CentroDeCustoCliente.Cd_PessoaUsuaria,")
        myBuffer.AppendLine("       CentroDeCustoCliente.Ic_Sincronizado,")
        myBuffer.AppendLine("       CentroDeCustoCliente.Nm_CentroDeCustoCliente,")
        myBuffer.AppendLine("       CentroDeCustoCliente.No_ModoControleFornecimento,")
        myBuffer.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        myBuffer.AppendLine("FROM   CentroDeCustoCliente")

        If CdCentroDeCustoCliente <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CentroDeCustoCliente.Cd_CentroDeCustoCliente=@CdCentroDeCustoCliente")
        End If
        If CdCliente <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CentroDeCustoCliente.Cd_Cliente=@CdCliente")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CentroDeCustoCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return myBuffer.ToString

    End Function
    ''' <summary>
    ''' Seleciona o objeto verificando apenas se ele existe no banco de dados
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function _existeSQLSelect(ByRef CdCentroDeCustoCliente As Integer,
                                            ByRef CdCliente As Integer,
                                            ByRef CdPessoaUsuaria As Integer) As String
        ' Uses the same conditions as _obterSQLSelect but lists the table's columns without the
        ' checksum, and a zero key part widens the match in the same way.
        Dim myBuffer As New System.Text.StringBuilder

        Dim blnWhere As Boolean

        myBuffer.AppendLine("SELECT ")
        myBuffer.AppendLine("       CentroDeCustoCliente.Cd_CentroDeCustoCliente,")
        myBuffer.AppendLine("       CentroDeCustoCliente.Cd_Cliente,")
        myBuffer.AppendLine("       CentroDeCustoCliente.Cd_PessoaUsuaria,")
        myBuffer.AppendLine("       CentroDeCustoCliente.Ic_Sincronizado,")
        myBuffer.AppendLine("       CentroDeCustoCliente.Nm_CentroDeCustoCliente,")
        myBuffer.AppendLine("       CentroDeCustoCliente.No_ModoControleFornecimento")
        myBuffer.AppendLine("FROM   CentroDeCustoCliente")

        If CdCentroDeCustoCliente <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CentroDeCustoCliente.Cd_CentroDeCustoCliente=@CdCentroDeCustoCliente")
        End If
        If CdCliente <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CentroDeCustoCliente.Cd_Cliente=@CdCliente")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CentroDeCustoCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return myBuffer.ToString

    End Function
    ''' <summary>
    ''' Obtém somente o No_CheckSum do objeto de negócio
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCentroDeCustoCliente As Integer,
                                            ByRef CdCliente As Integer,
                                            ByRef CdPessoaUsuaria As Integer) As String
        ' Returns only the checksum, filtered by the same nonzero key parts as _obterSQLSelect, so
        ' it can be compared with the No_CheckSum that query returned for the same row.
        Dim myBuffer As New System.Text.StringBuilder

        Dim blnWhere As Boolean

        myBuffer.AppendLine("SELECT ")
        myBuffer.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        myBuffer.AppendLine("FROM   CentroDeCustoCliente")

        If CdCentroDeCustoCliente <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CentroDeCustoCliente.Cd_CentroDeCustoCliente=@CdCentroDeCustoCliente")
        End If
        If CdCliente <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CentroDeCustoCliente.Cd_Cliente=@CdCliente")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CentroDeCustoCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return myBuffer.ToString

    End Function

#End Region

#Region "Métodos de Manutenção de Objetos no Banco de Dados"

    ''' <summary>
    ''' Insere uma linha no banco de dados
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function _consultarSQLInsert() As String
        ' Every column is written, Cd_CentroDeCustoCliente included, so the caller supplies all
        ' three key values through @Cd_CentroDeCustoCliente, @Cd_Cliente and @Cd_PessoaUsuaria.
        Dim myBuffer As New System.Text.StringBuilder

        myBuffer.AppendLine("INSERT INTO CentroDeCustoCliente")
        myBuffer.AppendLine("           (Cd_CentroDeCustoCliente")
        myBuffer.AppendLine("           ,Cd_Cliente")
        myBuffer.AppendLine("           ,Cd_PessoaUsuaria")
        myBuffer.AppendLine("           ,Ic_Sincronizado")
        myBuffer.AppendLine("           ,Nm_CentroDeCustoCliente")
        myBuffer.AppendLine("           ,No_ModoControleFornecimento)")
        myBuffer.AppendLine("VALUES")
        myBuffer.AppendLine("           (@Cd_CentroDeCustoCliente")
        myBuffer.AppendLine("           ,@Cd_Cliente")
        myBuffer.AppendLine("           ,@Cd_PessoaUsuaria")
        myBuffer.AppendLine("           ,@Ic_Sincronizado")
        myBuffer.AppendLine("           ,@Nm_CentroDeCustoCliente")
        myBuffer.AppendLine("           ,@No_ModoControleFornecimento)")

        Return myBuffer.ToString

    End Function
    ''' <summary>
    ''' Atualiza uma linha no banco de dados
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Changes only Ic_Sincronizado, Nm_CentroDeCustoCliente and No_ModoControleFornecimento;
        ' the three key columns appear only in WHERE, so this statement cannot move a row to
        ' another key, and all three key parameters must be bound.
        Dim myBuffer As New System.Text.StringBuilder

        myBuffer.AppendLine("Update CentroDeCustoCliente")
        myBuffer.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        myBuffer.AppendLine("      ,Nm_CentroDeCustoCliente = @Nm_CentroDeCustoCliente")
        myBuffer.AppendLine("      ,No_ModoControleFornecimento = @No_ModoControleFornecimento")
        myBuffer.AppendLine("WHERE  Cd_CentroDeCustoCliente = @Cd_CentroDeCustoCliente")
        myBuffer.AppendLine("       And Cd_Cliente = @Cd_Cliente")
        myBuffer.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return myBuffer.ToString

    End Function
    ''' <summary>
    ''' Exclui uma linha no banco de dados
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function _consultarSQLDelete() As String
        ' Requires all three key parts and matches them exactly, with no skipping of zero values
        ' as in the reads, so a 0 key value deletes only rows actually stored with 0 in that
        ' column.
        Dim myBuffer As New System.Text.StringBuilder

        myBuffer.AppendLine("DELETE ")
        myBuffer.AppendLine("FROM   CentroDeCustoCliente")
        myBuffer.AppendLine("WHERE  Cd_CentroDeCustoCliente = @Cd_CentroDeCustoCliente")
        myBuffer.AppendLine("       And Cd_Cliente = @Cd_Cliente")
        myBuffer.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return myBuffer.ToString

    End Function

#End Region

End Class
