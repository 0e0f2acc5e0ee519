' Builds SQL Server command text for the ArquivoCNAB240 table and for taking new Cd_ArquivoCNAB240
' values from the SequenciadorGeral counter. Each Shared function returns a string built in a
' StringBuilder; the caller binds the @ parameters and runs it. The select builders treat a zero
' argument as "no filter", and a local flag decides whether the next condition is preceded by
' WHERE or And. The insert writes the key explicitly, so a caller needs a key value, such as one
' read by the identifier batch, before inserting.
Imports System.Data.SqlClient
Imports System.Text
Friend Class ArquivoCNAB240DALSQL
    ''' <summary>
    ''' Retorna comando Sql de Select para obter o proximo identificador para Insert
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        ' Returns a two-statement batch: a read of the counter for 'Cd_ArquivoCNAB240', followed
        ' by its increment.
        Dim saida As New StringBuilder


        ' The SELECT comes before the UPDATE, so the result set holds the value before the
        ' increment. For example, a counter at 41 returns 41 and leaves 42 for the next call.
        saida.AppendLine("Select  SequenciadorGeral.No_Sequencial")
        saida.AppendLine("FROM    SequenciadorGeral")
        saida.AppendLine("WHERE  Nm_Atributo = 'Cd_ArquivoCNAB240'")
        ' This statement returns no rows, so the batch's only result set is the counter read
        ' above. Each call moves the counter on by one, even if the value read is never used.
        saida.AppendLine("UPDATE SequenciadorGeral ")
        saida.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        saida.AppendLine("WHERE  Nm_Atributo = 'Cd_ArquivoCNAB240'")

        Return saida.ToString
    End Function
    ''' <summary>
    ''' Retorna comando Sql de Select
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdArquivoCNAB240 As Int32 = 0 _
                                              , Optional ByVal CdPessoaUsuaria As Int32 = 0 _
                                               ) As String

        ' Each column line ends with a comma so that the checksum expression can follow it.
        Dim saida As New StringBuilder
        saida.AppendLine("SELECT ")
        saida.AppendLine("       ArquivoCNAB240.Cd_Agencia,")
        saida.AppendLine("       ArquivoCNAB240.Cd_ArquivoCNAB240,")
        saida.AppendLine("       ArquivoCNAB240.Cd_Banco,")
        saida.AppendLine("       ArquivoCNAB240.Cd_Conta,")
        saida.AppendLine("       ArquivoCNAB240.Cd_PessoaUsuaria,")
        saida.AppendLine("       ArquivoCNAB240.Dt_GeracaoArquivoCNAB240,")
        saida.AppendLine("       ArquivoCNAB240.Ic_Sincronizado,")
        saida.AppendLine("       ArquivoCNAB240.No_BDFezAtualizacao,")

        ' BINARY_CHECKSUM(*) covers every column of the table row, not only the ones listed, so
        ' any change to the row changes No_CheckSum.
        saida.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        saida.AppendLine("FROM   ArquivoCNAB240")
        Dim comWhere As Boolean
        ' An Int32 compared with Nothing is compared with 0, so a zero argument omits its
        ' condition. For example, CdArquivoCNAB240=7 and CdPessoaUsuaria=0 give "WHERE /
        ' ArquivoCNAB240.Cd_ArquivoCNAB240=@CdArquivoCNAB240".
        If Not CdArquivoCNAB240 = Nothing Then
           If Not comWhere Then
              saida.AppendLine("WHERE    ")
              comWhere = True
           Else
              saida.AppendLine("         And ")
           End If
            saida.AppendLine("ArquivoCNAB240.Cd_ArquivoCNAB240=@CdArquivoCNAB240")
        End If
        If Not CdPessoaUsuaria = Nothing Then
           If Not comWhere Then
              saida.AppendLine("WHERE    ")
              comWhere = True
           Else
              saida.AppendLine("         And ")
           End If
            ' These parameter names have no underscore, unlike @Cd_PessoaUsuaria in the insert,
            ' update and delete texts, so bindings must follow the text in use.
            saida.AppendLine("ArquivoCNAB240.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' With both arguments zero, no WHERE clause is written and every row is returned.
        Return saida.ToString
    End Function


    ''' <summary>
    ''' Retorna comando Sql de Select para obter o registro
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdArquivoCNAB240 As Int32 _
                                          ,ByRef CdPessoaUsuaria As Int32 _
                                          ) As String

        ' Produces the same text as _consultarSQLSelect. The ByRef arguments are only read, and
        ' zero still means no filter.
        Dim saida As New StringBuilder
        saida.AppendLine("SELECT ")
        saida.AppendLine("       ArquivoCNAB240.Cd_Agencia,")
        saida.AppendLine("       ArquivoCNAB240.Cd_ArquivoCNAB240,")
        saida.AppendLine("       ArquivoCNAB240.Cd_Banco,")
        saida.AppendLine("       ArquivoCNAB240.Cd_Conta,")
        saida.AppendLine("       ArquivoCNAB240.Cd_PessoaUsuaria,")
        saida.AppendLine("       ArquivoCNAB240.Dt_GeracaoArquivoCNAB240,")
        saida.AppendLine("       ArquivoCNAB240.Ic_Sincronizado,")
        saida.AppendLine("       ArquivoCNAB240.No_BDFezAtualizacao,")


        saida.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        saida.AppendLine("FROM   ArquivoCNAB240")
        Dim comWhere As Boolean
        If Not CdArquivoCNAB240 = Nothing Then
           If Not comWhere Then
              saida.AppendLine("WHERE    ")
              comWhere = True
           Else
              saida.AppendLine("         And ")
           End If
            saida.AppendLine("ArquivoCNAB240.Cd_ArquivoCNAB240=@CdArquivoCNAB240")
        End If
        If Not CdPessoaUsuaria = Nothing Then
           If Not comWhere Then
              saida.AppendLine("WHERE    ")
              comWhere = True
           Else
              saida.AppendLine("         And ")
           End If
            saida.AppendLine("ArquivoCNAB240.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return saida.ToString
    End Function

    ''' <summary>
    ''' Retorna comando Sql de Select para verificar se o objeto existe
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdArquivoCNAB240 As Int32 _
                                           ,ByRef CdPessoaUsuaria As Int32 _
                                           ) As String

        ' Lists the same columns without the checksum, so the last column has no trailing comma.
        Dim saida As New StringBuilder
        saida.AppendLine("SELECT ")
        saida.AppendLine("       ArquivoCNAB240.Cd_Agencia,")
        saida.AppendLine("       ArquivoCNAB240.Cd_ArquivoCNAB240,")
        saida.AppendLine("       ArquivoCNAB240.Cd_Banco,")
        saida.AppendLine("       ArquivoCNAB240.Cd_Conta,")
        saida.AppendLine("       ArquivoCNAB240.Cd_PessoaUsuaria,")
        saida.AppendLine("       ArquivoCNAB240.Dt_GeracaoArquivoCNAB240,")
        saida.AppendLine("       ArquivoCNAB240.Ic_Sincronizado,")
        saida.AppendLine("       ArquivoCNAB240.No_BDFezAtualizacao")
        saida.AppendLine("FROM   ArquivoCNAB240")
        Dim comWhere As Boolean
        If Not CdArquivoCNAB240 = Nothing Then
           If Not comWhere Then
              saida.AppendLine("WHERE    ")
              comWhere = True
           Else
              saida.AppendLine("         And ")
           End If
            saida.AppendLine("ArquivoCNAB240.Cd_ArquivoCNAB240=@CdArquivoCNAB240")
        End If
        If Not CdPessoaUsuaria = Nothing Then
           If Not comWhere Then
              saida.AppendLine("WHERE    ")
              comWhere = True
           Else
              saida.AppendLine("         And ")
           End If
            saida.AppendLine("ArquivoCNAB240.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return saida.ToString
    End Function

    ''' <summary>
    ''' Retorna comando Sql de Select para obter o valor de numero de checksum do registro
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdArquivoCNAB240 As Int32 _
                                                    ,ByRef CdPessoaUsuaria As Int32 _
                                                    ) As String

        ' Selects only the row checksum, which equals the No_CheckSum value the other selects
        ' return for the same row.
        Dim saida As New StringBuilder

        saida.AppendLine("SELECT ")


        saida.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        saida.AppendLine("FROM   ArquivoCNAB240")
        Dim comWhere As Boolean
        If Not CdArquivoCNAB240 = Nothing Then
           If Not comWhere Then
              saida.AppendLine("WHERE    ")
              comWhere = True
           Else
              saida.AppendLine("         And ")
           End If
            saida.AppendLine("ArquivoCNAB240.Cd_ArquivoCNAB240=@CdArquivoCNAB240")
        End If
        If Not CdPessoaUsuaria = Nothing Then
           If Not comWhere Then
              saida.AppendLine("WHERE    ")
              comWhere = True
           Else
              saida.AppendLine("         And ")
           End If
            saida.AppendLine("ArquivoCNAB240.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return saida.ToString
    End Function


    ''' <summary>
    ''' Retorna comando Sql de Insert
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        ' Cd_ArquivoCNAB240 is inserted from a parameter, not generated by the statement, so the
        ' caller must bind a key value.
        Dim saida As New StringBuilder
        saida.AppendLine("INSERT INTO ArquivoCNAB240")
        saida.AppendLine("           (Cd_Agencia")
        saida.AppendLine("           ,Cd_ArquivoCNAB240")
        saida.AppendLine("           ,Cd_Banco")
        saida.AppendLine("           ,Cd_Conta")
        saida.AppendLine("           ,Cd_PessoaUsuaria")
        saida.AppendLine("           ,Dt_GeracaoArquivoCNAB240")
        saida.AppendLine("           ,Ic_Sincronizado")
        saida.AppendLine("           ,No_BDFezAtualizacao)")
        saida.AppendLine("VALUES")
        saida.AppendLine("           (@Cd_Agencia")
        saida.AppendLine("           ,@Cd_ArquivoCNAB240")
        saida.AppendLine("           ,@Cd_Banco")
        saida.AppendLine("           ,@Cd_Conta")
        saida.AppendLine("           ,@Cd_PessoaUsuaria")
        saida.AppendLine("           ,@Dt_GeracaoArquivoCNAB240")
        saida.AppendLine("           ,@Ic_Sincronizado")
        saida.AppendLine("           ,@No_BDFezAtualizacao)")
        Return saida.ToString
    End Function

    ''' <summary>
    ''' Retorna comando Sql de Update
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Neither key column is in SET, so an update changes the other six columns of an existing
        ' row but cannot re-key it.
        Dim saida As New StringBuilder
        saida.AppendLine("Update ArquivoCNAB240")
        saida.AppendLine("SET    Cd_Agencia = @Cd_Agencia")
        saida.AppendLine("      ,Cd_Banco = @Cd_Banco")
        saida.AppendLine("      ,Cd_Conta = @Cd_Conta")
        saida.AppendLine("      ,Dt_GeracaoArquivoCNAB240 = @Dt_GeracaoArquivoCNAB240")
        saida.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        saida.AppendLine("      ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
        ' Both key parameters are required; unlike the selects, there is no zero-means-all case
        ' here.
        saida.AppendLine("WHERE  Cd_ArquivoCNAB240 = @Cd_ArquivoCNAB240")
        saida.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return saida.ToString
    End Function

    ''' <summary>
    ''' Retorna comando Sql de Delete
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim saida As New StringBuilder
        saida.AppendLine("DELETE ")
        saida.AppendLine("FROM   ArquivoCNAB240")

        ' Removes only rows matching both the file key and the person key.
        saida.AppendLine("WHERE  Cd_ArquivoCNAB240 = @Cd_ArquivoCNAB240")
        saida.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return saida.ToString
    End Function
End Class
