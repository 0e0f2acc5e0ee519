Friend Class RegistroLoteArquivoCNAB240DALSQL

#Region "Métodos gerais"

    ''' <summary>
    ''' O método Consultar SQL Select Identificador.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        ' Returns a two-statement batch with no parameters. The SELECT runs first, so the result
        ' set holds the counter before it is incremented. For example, if No_Sequencial is 41, the
        ' reader gets 41 and the row is left at 42. If no row has this Nm_Atributo, the SELECT
        ' returns no rows and the UPDATE changes nothing.
        Dim sql As New Text.StringBuilder

        sql.AppendLine("Select SequenciadorGeral.No_Sequencial")
        sql.AppendLine("FROM   SequenciadorGeral")
        sql.AppendLine("WHERE  Nm_Atributo = 'No_RegistroLoteArquivoCNAB240'")

        ' The UPDATE must stay after the SELECT. If the order were swapped, the value read back
        ' would be the incremented one, and the next caller would get the same number again.
        sql.AppendLine("UPDATE SequenciadorGeral ")
        sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("WHERE  Nm_Atributo = 'No_RegistroLoteArquivoCNAB240'")

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' O método Consultar SQL Select.
    ''' Seleciona registros pela chave primária.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdArquivoCNAB240 As Integer = Nothing, Optional ByVal CdLoteArquivoCNAB240 As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NoRegistroLoteArquivoCNAB240 As Integer = Nothing) As String

        ' Each optional key defaults to Nothing, which for Integer is 0. Because of this, a key
        ' whose real value is 0 can never be filtered on: it is treated as absent. If every
        ' argument is left out, no WHERE clause is written and the query returns every row of the
        ' table.
        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Cd_Agencia,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Cd_ArquivoCNAB240,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Cd_Banco,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Cd_Conta,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Cd_LoteArquivoCNAB240,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Cd_Pessoa,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Cd_PessoaUsuaria,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Dt_Pagamento,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Dv_Agencia,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Dv_AgenciaConta,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Dv_Conta,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Ic_Sincronizado,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.No_BDFezAtualizacao,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.No_CamaraCentralizadora,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.No_Finalidade,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.No_ModoAviso,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.No_RegistroLoteArquivoCNAB240,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Vl_Pagamento,")
        ' BINARY_CHECKSUM(*) is computed by SQL Server over every column of the row and returned
        ' as No_CheckSum. _obterNoCheckSumSQLSelect uses the same expression, so both results for
        ' the same row can be compared.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   RegistroLoteArquivoCNAB240")
        ' Records whether the WHERE keyword has already been written. The first key that is
        ' present opens the clause, and each later one is prefixed with And. For example,
        ' CdArquivoCNAB240=5, CdLoteArquivoCNAB240=0 and CdPessoaUsuaria=7 give "WHERE
        ' Cd_ArquivoCNAB240=@CdArquivoCNAB240 And Cd_PessoaUsuaria=@CdPessoaUsuaria".
        Dim where As Boolean
        ' For an Integer, <> Nothing is the same as <> 0. Only the placeholder goes into the text;
        ' the argument's value itself is never embedded.
        If CdArquivoCNAB240 <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            ' This placeholder has no underscore. The caller must supply @CdArquivoCNAB240, not
            ' the @Cd_ArquivoCNAB240 name used by the insert, update and delete builders.
            sql.AppendLine("RegistroLoteArquivoCNAB240.Cd_ArquivoCNAB240=@CdArquivoCNAB240")
        End If
        If CdLoteArquivoCNAB240 <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RegistroLoteArquivoCNAB240.Cd_LoteArquivoCNAB240=@CdLoteArquivoCNAB240")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RegistroLoteArquivoCNAB240.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoRegistroLoteArquivoCNAB240 <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RegistroLoteArquivoCNAB240.No_RegistroLoteArquivoCNAB240=@NoRegistroLoteArquivoCNAB240")
        End If

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' O método Obter SQL Select.
    ''' Seleciona registros pela chave primária.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRegistroLoteArquivoCNAB240 As Integer) As String

        ' Produces the same text as _consultarSQLSelect, checksum column included, but all four
        ' keys are required. They are declared ByRef yet only read, so the caller's variables are
        ' never changed. Passing 0 for a key still drops its condition, exactly as in the optional
        ' form.
        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Cd_Agencia,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Cd_ArquivoCNAB240,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Cd_Banco,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Cd_Conta,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Cd_LoteArquivoCNAB240,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Cd_Pessoa,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Cd_PessoaUsuaria,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Dt_Pagamento,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Dv_Agencia,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Dv_AgenciaConta,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Dv_Conta,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Ic_Sincronizado,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.No_BDFezAtualizacao,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.No_CamaraCentralizadora,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.No_Finalidade,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.No_ModoAviso,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.No_RegistroLoteArquivoCNAB240,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Vl_Pagamento,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   RegistroLoteArquivoCNAB240")
        Dim where As Boolean
        ' The same zero-means-absent rule applies here. Passing all zeros yields an unfiltered
        ' select over the whole table.
        If CdArquivoCNAB240 <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RegistroLoteArquivoCNAB240.Cd_ArquivoCNAB240=@CdArquivoCNAB240")
        End If
        If CdLoteArquivoCNAB240 <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RegistroLoteArquivoCNAB240.Cd_LoteArquivoCNAB240=@CdLoteArquivoCNAB240")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RegistroLoteArquivoCNAB240.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoRegistroLoteArquivoCNAB240 <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RegistroLoteArquivoCNAB240.No_RegistroLoteArquivoCNAB240=@NoRegistroLoteArquivoCNAB240")
        End If

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' O método Existe SQL Select.
    ''' Verifica se existe registrado campos da chave primária.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRegistroLoteArquivoCNAB240 As Integer) As String

        ' Selects the same columns without the checksum, using the identical filter logic. The
        ' text itself yields no true or false value: the caller must judge existence from whether
        ' any row comes back, and with all keys 0 any non-empty table counts as a match.
        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Cd_Agencia,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Cd_ArquivoCNAB240,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Cd_Banco,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Cd_Conta,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Cd_LoteArquivoCNAB240,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Cd_Pessoa,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Cd_PessoaUsuaria,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Dt_Pagamento,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Dv_Agencia,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Dv_AgenciaConta,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Dv_Conta,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Ic_Sincronizado,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.No_BDFezAtualizacao,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.No_CamaraCentralizadora,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.No_Finalidade,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.No_ModoAviso,")
        sql.AppendLine("       RegistroLoteArquivoCNAB240.No_RegistroLoteArquivoCNAB240,")
        ' This column has no trailing comma because it is the last one in the list. Adding a
        ' column after it needs a comma here, or the SQL becomes invalid.
        sql.AppendLine("       RegistroLoteArquivoCNAB240.Vl_Pagamento")
        sql.AppendLine("FROM   RegistroLoteArquivoCNAB240")
        Dim where As Boolean
        If CdArquivoCNAB240 <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RegistroLoteArquivoCNAB240.Cd_ArquivoCNAB240=@CdArquivoCNAB240")
        End If
        If CdLoteArquivoCNAB240 <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RegistroLoteArquivoCNAB240.Cd_LoteArquivoCNAB240=@CdLoteArquivoCNAB240")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RegistroLoteArquivoCNAB240.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoRegistroLoteArquivoCNAB240 <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RegistroLoteArquivoCNAB240.No_RegistroLoteArquivoCNAB240=@NoRegistroLoteArquivoCNAB240")
        End If

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' O método Obter check sum SQL Select.
    ''' Obtém o check sum do registro pelos campos da chave primária.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRegistroLoteArquivoCNAB240 As Integer) As String

        ' Returns only the No_CheckSum column. Filtered on the full key it gives at most one value
        ' per matching row. With some keys 0 it can return many rows, one checksum for each row
        ' that matches the remaining conditions.
        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   RegistroLoteArquivoCNAB240")
        Dim where As Boolean
        If CdArquivoCNAB240 <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RegistroLoteArquivoCNAB240.Cd_ArquivoCNAB240=@CdArquivoCNAB240")
        End If
        If CdLoteArquivoCNAB240 <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RegistroLoteArquivoCNAB240.Cd_LoteArquivoCNAB240=@CdLoteArquivoCNAB240")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RegistroLoteArquivoCNAB240.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoRegistroLoteArquivoCNAB240 <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RegistroLoteArquivoCNAB240.No_RegistroLoteArquivoCNAB240=@NoRegistroLoteArquivoCNAB240")
        End If

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' O método Consultar SQL Insert.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        ' Inserts all 18 columns, including the four key columns. The caller must therefore supply
        ' No_RegistroLoteArquivoCNAB240 itself, for example from the value read by
        ' _consultarSQLSelectIdentificador.
        Dim sql As New Text.StringBuilder

        sql.AppendLine("INSERT INTO RegistroLoteArquivoCNAB240")
        sql.AppendLine("           (Cd_Agencia")
        sql.AppendLine("           ,Cd_ArquivoCNAB240")
        sql.AppendLine("           ,Cd_Banco")
        sql.AppendLine("           ,Cd_Conta")
        sql.AppendLine("           ,Cd_LoteArquivoCNAB240")
        sql.AppendLine("           ,Cd_Pessoa")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Dt_Pagamento")
        sql.AppendLine("           ,Dv_Agencia")
        sql.AppendLine("           ,Dv_AgenciaConta")
        sql.AppendLine("           ,Dv_Conta")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_BDFezAtualizacao")
        sql.AppendLine("           ,No_CamaraCentralizadora")
        sql.AppendLine("           ,No_Finalidade")
        sql.AppendLine("           ,No_ModoAviso")
        sql.AppendLine("           ,No_RegistroLoteArquivoCNAB240")
        sql.AppendLine("           ,Vl_Pagamento)")
        sql.AppendLine("VALUES")
        ' The VALUES list must keep the same order and count as the column list above. Each
        ' placeholder is positional, so adding, removing or reordering a column on only one side
        ' stores values in the wrong columns or makes the statement fail.
        sql.AppendLine("           (@Cd_Agencia")
        sql.AppendLine("           ,@Cd_ArquivoCNAB240")
        sql.AppendLine("           ,@Cd_Banco")
        sql.AppendLine("           ,@Cd_Conta")
        sql.AppendLine("           ,@Cd_LoteArquivoCNAB240")
        sql.AppendLine("           ,@Cd_Pessoa")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Dt_Pagamento")
        sql.AppendLine("           ,@Dv_Agencia")
        sql.AppendLine("           ,@Dv_AgenciaConta")
        sql.AppendLine("           ,@Dv_Conta")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_BDFezAtualizacao")
        sql.AppendLine("           ,@No_CamaraCentralizadora")
        sql.AppendLine("           ,@No_Finalidade")
        sql.AppendLine("           ,@No_ModoAviso")
        sql.AppendLine("           ,@No_RegistroLoteArquivoCNAB240")
        sql.AppendLine("           ,@Vl_Pagamento)")

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' O método Consultar SQL Update.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        ' Sets the 14 non-key columns. The four key columns appear only in the WHERE clause, so
        ' this statement can never change a row's key.
        Dim sql As New Text.StringBuilder

        sql.AppendLine("Update RegistroLoteArquivoCNAB240")
        sql.AppendLine("SET    Cd_Agencia = @Cd_Agencia")
        sql.AppendLine("      ,Cd_Banco = @Cd_Banco")
        sql.AppendLine("      ,Cd_Conta = @Cd_Conta")
        sql.AppendLine("      ,Cd_Pessoa = @Cd_Pessoa")
        sql.AppendLine("      ,Dt_Pagamento = @Dt_Pagamento")
        sql.AppendLine("      ,Dv_Agencia = @Dv_Agencia")
        sql.AppendLine("      ,Dv_AgenciaConta = @Dv_AgenciaConta")
        sql.AppendLine("      ,Dv_Conta = @Dv_Conta")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
        sql.AppendLine("      ,No_CamaraCentralizadora = @No_CamaraCentralizadora")
        sql.AppendLine("      ,No_Finalidade = @No_Finalidade")
        sql.AppendLine("      ,No_ModoAviso = @No_ModoAviso")
        sql.AppendLine("      ,Vl_Pagamento = @Vl_Pagamento")
        ' Unlike the select builders, every key condition is always present. A key value of 0 is
        ' matched literally instead of being dropped, and if no row has that exact key the update
        ' affects zero rows.
        sql.AppendLine("WHERE  Cd_ArquivoCNAB240 = @Cd_ArquivoCNAB240")
        sql.AppendLine("       And Cd_LoteArquivoCNAB240 = @Cd_LoteArquivoCNAB240")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_RegistroLoteArquivoCNAB240 = @No_RegistroLoteArquivoCNAB240")

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' O método Consultar SQL Delete.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        ' Deletes by the full four-column key, using the same underscored placeholder names as the
        ' update. Since all four conditions are always present, one call removes at most the rows
        ' sharing that exact key, and never the whole table.
        Dim sql As New Text.StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   RegistroLoteArquivoCNAB240")
        sql.AppendLine("WHERE  Cd_ArquivoCNAB240 = @Cd_ArquivoCNAB240")
        sql.AppendLine("       And Cd_LoteArquivoCNAB240 = @Cd_LoteArquivoCNAB240")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_RegistroLoteArquivoCNAB240 = @No_RegistroLoteArquivoCNAB240")

        Return sql.ToString()

    End Function

#End Region

End Class
