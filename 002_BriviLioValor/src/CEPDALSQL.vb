Friend Class CEPDALSQL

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
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdBairro As Integer = 0,
                                            Optional ByVal CdCidade As Integer = 0,
                                            Optional ByVal CdEp As String = "",
                                            Optional ByVal CdTipoLogradouro As Integer = 0,
                                            Optional ByVal NmLogradouro As String = "") As String
        ' Every filter is optional: a zero integer or a blank string leaves that column
        ' unfiltered, so a call with no arguments returns every joined row and a real code of 0
        ' cannot be searched for.
        Dim myBuffer As New System.Text.StringBuilder

        ' Starts False and turns True once the first condition is written, so the first filter
        ' present gets WHERE and each later one gets And.
        Dim blnWhere As Boolean

        myBuffer.AppendLine("SELECT ")
        myBuffer.AppendLine("       CEP.Cd_Bairro,")
        myBuffer.AppendLine("       CEP.Cd_Cidade,")
        myBuffer.AppendLine("       CEP.Cd_Ep,")
        myBuffer.AppendLine("       CEP.Cd_TipoLogradouro,")
        myBuffer.AppendLine("       CEP.Ic_Sincronizado,")
        myBuffer.AppendLine("       CEP.Nm_Logradouro,")
        myBuffer.AppendLine("       CEP.No_BDFezAtualizacao,")
        myBuffer.AppendLine("       Cidade.Nm_Cidade,")
        myBuffer.AppendLine("       Cidade.Cd_UF,")
        myBuffer.AppendLine("       Bairro.Nm_Bairro,")
        myBuffer.AppendLine("       TipoLogradouro.Nm_TipoLogradouro,")
        ' No_CheckSum is built over the same FROM and joins as _obterNoCheckSumSQLSelect, so a
        ' checksum read here and one read through that query are computed alike for the same CEP
        ' row.
        myBuffer.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        myBuffer.AppendLine("FROM   CEP")
        ' The inner joins drop any CEP row whose Cd_Cidade, Cd_Bairro or Cd_TipoLogradouro has no
        ' matching row, so such a row cannot be listed here even though _existeSQLSelect, which
        ' has no joins, still finds it.
        myBuffer.AppendLine("       INNER JOIN Cidade On Cidade.Cd_Cidade = CEP.Cd_Cidade")
        myBuffer.AppendLine("       INNER JOIN Bairro On Bairro.Cd_Bairro = CEP.Cd_Bairro")
        myBuffer.AppendLine("       INNER JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = CEP.Cd_TipoLogradouro")

        ' Worked example: CdBairro = 5 and CdCidade = 3 with the rest defaulted yields the lines
        ' WHERE, CEP.Cd_Bairro=@CdBairro, And, CEP.Cd_Cidade=@CdCidade, and the caller must then
        ' bind both @CdBairro and @CdCidade.
        If CdBairro <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CEP.Cd_Bairro=@CdBairro")
        End If
        If CdCidade <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CEP.Cd_Cidade=@CdCidade")
        End If
        ' Trim is called on the argument itself, so passing Nothing instead of an empty string
        ' raises NullReferenceException; a string of spaces counts as blank and adds no filter.
        If CdEp.Trim <> "" Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            ' Only the column goes through Upper and no wildcards are added here, so the bound
            ' @CdEp value decides whether this is an exact or a partial match and whether stored
            ' case is ignored.
            myBuffer.AppendLine("Upper(CEP.Cd_Ep) Like @CdEp")
        End If
        If CdTipoLogradouro <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CEP.Cd_TipoLogradouro=@CdTipoLogradouro")
        End If
        If NmLogradouro.Trim <> "" Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            ' As with @CdEp, the caller supplies the pattern for @NmLogradouro; every filter
            ' combines with the others through And, never Or.
            myBuffer.AppendLine("Upper(CEP.Nm_Logradouro) Like @NmLogradouro")
        End If

        Return myBuffer.ToString

    End Function
    ''' <summary>
    ''' Obtem os daos de uma linha do banco de dados
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function _obterSQLSelect(ByRef CdEp As String) As String
        ' Returns the same columns and joins as _consultarSQLSelect but filters only on CdEp; a
        ' blank CdEp leaves out the WHERE clause, so the text then matches every joined row rather
        ' than one. CdEp is taken ByRef but only read.
        Dim myBuffer As New System.Text.StringBuilder

        Dim blnWhere As Boolean

        myBuffer.AppendLine("SELECT ")
        myBuffer.AppendLine("       CEP.Cd_Bairro,")
        myBuffer.AppendLine("       CEP.Cd_Cidade,")
        myBuffer.AppendLine("       CEP.Cd_Ep,")
        myBuffer.AppendLine("       CEP.Cd_TipoLogradouro,")
        myBuffer.AppendLine("       CEP.Ic_Sincronizado,")
        myBuffer.AppendLine("       CEP.Nm_Logradouro,")
        myBuffer.AppendLine("       CEP.No_BDFezAtualizacao,")
        myBuffer.AppendLine("       Cidade.Nm_Cidade,")
        myBuffer.AppendLine("       Cidade.Cd_UF,")
        myBuffer.AppendLine("       Bairro.Nm_Bairro,")
        myBuffer.AppendLine("       TipoLogradouro.Nm_TipoLogradouro,")
        myBuffer.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        myBuffer.AppendLine("FROM   CEP")
        myBuffer.AppendLine("       INNER JOIN Cidade On Cidade.Cd_Cidade = CEP.Cd_Cidade")
        myBuffer.AppendLine("       INNER JOIN Bairro On Bairro.Cd_Bairro = CEP.Cd_Bairro")
        myBuffer.AppendLine("       INNER JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = CEP.Cd_TipoLogradouro")

        If CdEp.Trim <> "" Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("Upper(CEP.Cd_Ep) Like @CdEp")
        End If

        Return myBuffer.ToString

    End Function
    ''' <summary>
    ''' Seleciona o objeto verificando apenas se ele existe no banco de dados
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function _existeSQLSelect(ByRef CdEp As String) As String
        ' Reads the CEP columns alone, with no joins and no checksum, so it finds a CEP row even
        ' when its Cidade, Bairro or TipoLogradouro row is absent.
        Dim myBuffer As New System.Text.StringBuilder

        Dim blnWhere As Boolean

        myBuffer.AppendLine("SELECT ")
        myBuffer.AppendLine("       CEP.Cd_Bairro,")
        myBuffer.AppendLine("       CEP.Cd_Cidade,")
        myBuffer.AppendLine("       CEP.Cd_Ep,")
        myBuffer.AppendLine("       CEP.Cd_TipoLogradouro,")
        myBuffer.AppendLine("       CEP.Ic_Sincronizado,")
        myBuffer.AppendLine("       CEP.Nm_Logradouro,")
        myBuffer.AppendLine("       CEP.No_BDFezAtualizacao")
        myBuffer.AppendLine("FROM   CEP")

        If CdEp.Trim <> "" Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("Upper(CEP.Cd_Ep) Like @CdEp")
        End If

        Return myBuffer.ToString

    End Function
    ''' <summary>
    ''' Obtém somente o No_CheckSum do objeto de negócio
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdEp As String) As String
        ' Selects only the checksum over the same FROM and joins as the full reads, so the value
        ' matches the No_CheckSum those reads return for the same row; a row dropped by a join
        ' yields no result.
        Dim myBuffer As New System.Text.StringBuilder

        Dim blnWhere As Boolean

        myBuffer.AppendLine("SELECT ")
        myBuffer.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        myBuffer.AppendLine("FROM   CEP")
        myBuffer.AppendLine("       INNER JOIN Cidade On Cidade.Cd_Cidade = CEP.Cd_Cidade")
        myBuffer.AppendLine("       INNER JOIN Bairro On Bairro.Cd_Bairro = CEP.Cd_Bairro")
        myBuffer.AppendLine("       INNER JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = CEP.Cd_TipoLogradouro")

        If CdEp.Trim <> "" Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("Upper(CEP.Cd_Ep) Like @CdEp")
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
        ' Lists all seven CEP columns, so the caller supplies every value, the key Cd_Ep included,
        ' through underscore-named parameters such as @Cd_Ep rather than the @CdEp used by the
        ' reads.
        Dim myBuffer As New System.Text.StringBuilder

        myBuffer.AppendLine("INSERT INTO CEP")
        myBuffer.AppendLine("           (Cd_Bairro")
        myBuffer.AppendLine("           ,Cd_Cidade")
        myBuffer.AppendLine("           ,Cd_Ep")
        myBuffer.AppendLine("           ,Cd_TipoLogradouro")
        myBuffer.AppendLine("           ,Ic_Sincronizado")
        myBuffer.AppendLine("           ,Nm_Logradouro")
        myBuffer.AppendLine("           ,No_BDFezAtualizacao)")
        myBuffer.AppendLine("VALUES")
        myBuffer.AppendLine("           (@Cd_Bairro")
        myBuffer.AppendLine("           ,@Cd_Cidade")
        myBuffer.AppendLine("           ,@Cd_Ep")
        myBuffer.AppendLine("           ,@Cd_TipoLogradouro")
        myBuffer.AppendLine("           ,@Ic_Sincronizado")
        myBuffer.AppendLine("           ,@Nm_Logradouro")
        myBuffer.AppendLine("           ,@No_BDFezAtualizacao)")

        Return myBuffer.ToString

    End Function
    ''' <summary>
    ''' Atualiza uma linha no banco de dados
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Overwrites every column except Cd_Ep, which serves only as the key in WHERE, so this
        ' statement cannot change a row's Cd_Ep; the key is matched exactly, without the Upper and
        ' Like used by the reads.
        Dim myBuffer As New System.Text.StringBuilder

        myBuffer.AppendLine("Update CEP")
        myBuffer.AppendLine("SET    Cd_Bairro = @Cd_Bairro")
        myBuffer.AppendLine("      ,Cd_Cidade = @Cd_Cidade")
        myBuffer.AppendLine("      ,Cd_TipoLogradouro = @Cd_TipoLogradouro")
        myBuffer.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        myBuffer.AppendLine("      ,Nm_Logradouro = @Nm_Logradouro")
        myBuffer.AppendLine("      ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
        myBuffer.AppendLine("WHERE  Cd_Ep = @Cd_Ep")

        Return myBuffer.ToString

    End Function
    ''' <summary>
    ''' Exclui uma linha no banco de dados
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function _consultarSQLDelete() As String
        ' Deletes by exact Cd_Ep equality; if no row matches, nothing is removed and the statement
        ' itself raises no error.
        Dim myBuffer As New System.Text.StringBuilder

        myBuffer.AppendLine("DELETE ")
        myBuffer.AppendLine("FROM   CEP")
        myBuffer.AppendLine("WHERE  Cd_Ep = @Cd_Ep")

        Return myBuffer.ToString

    End Function

#End Region

End Class
