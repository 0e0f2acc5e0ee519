' Builds SQL Server command text for ChequeEmDepositoCCBancaria, whose rows are identified by the
' three integers Cd_DepositoCCBancaria, Cd_PessoaUsuaria and No_Recebimento and carry a sync flag
' Ic_Sincronizado. The query methods add one equality filter per key part whose argument is not 0,
' joined through a local WHERE/And flag, so any subset of the key can be searched. Update, delete
' and the record PAF methods always address a row by all three key parts exactly. The PAF methods
' record this table's row count in CheckSumTabela under the name 'ChequeEmDepositoCCBancaria', and
' record a checksum of Ic_Sincronizado in No_CheckSumPAF. The validation selects return
' differences that stay 0 while those stored values still match.
Imports System.Text

Friend Class ChequeEmDepositoCCBancariaDALSQL


#Region "Consultas"

    ''' <summary>Identificador da tabela de ChequeEmDepositoCCBancaria</summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim Sql As New StringBuilder

        Return Sql.ToString()

    End Function

    ''' <summary>Consultar ChequeEmDepositoCCBancaria</summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdDepositoCCBancaria As Integer = Nothing _
                                                 , Optional ByVal CdPessoaUsuaria As Integer = Nothing _
                                                 , Optional ByVal NoRecebimento As Integer = Nothing) As String

        Dim Sql As New StringBuilder

        ' Select Columns
        Sql.AppendLine("SELECT ")
        ' Key parts and flag come first and the row checksum last, so No_CheckSum is the fifth
        ' column (ordinal 4).
        Sql.AppendLine("       ChequeEmDepositoCCBancaria.Cd_DepositoCCBancaria,")
        Sql.AppendLine("       ChequeEmDepositoCCBancaria.Cd_PessoaUsuaria,")
        Sql.AppendLine("       ChequeEmDepositoCCBancaria.Ic_Sincronizado,")
        Sql.AppendLine("       ChequeEmDepositoCCBancaria.No_Recebimento,")
        ' BINARY_CHECKSUM(*) covers every column of the row, No_CheckSumPAF included, so running
        ' the record PAF update usually changes this value too.
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        Sql.AppendLine("FROM   ChequeEmDepositoCCBancaria")

        ' CdDepositoCCBancaria 7, CdPessoaUsuaria 0 and NoRecebimento 3 give "WHERE" plus the
        ' deposit test, then "And" plus the receipt test. The person test is skipped because 0
        ' counts as not given.
        Dim Where As Boolean

        ' _obterAPartirDaChavePrimaria
        If CdDepositoCCBancaria <> Nothing Then

            ' An Integer compared with Nothing is compared with 0, so a key value of 0 can never
            ' be used as a filter here; it always means no filter.
            If Not Where Then

                Sql.AppendLine("WHERE    ")
                Where = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("ChequeEmDepositoCCBancaria.Cd_DepositoCCBancaria=@CdDepositoCCBancaria")

        End If


        ' _obterAPartirDaChavePrimaria
        If CdPessoaUsuaria <> Nothing Then

            If Not Where Then

                Sql.AppendLine("WHERE    ")
                Where = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("ChequeEmDepositoCCBancaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If


        ' _obterAPartirDaChavePrimaria
        If NoRecebimento <> Nothing Then

            If Not Where Then

                Sql.AppendLine("WHERE    ")
                Where = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("ChequeEmDepositoCCBancaria.No_Recebimento=@NoRecebimento")

        End If

        Return Sql.ToString()

    End Function

    ''' <summary>Obter ChequeEmDepositoCCBancaria</summary>
    Friend Shared Function _obterSQLSelect(ByRef CdDepositoCCBancaria As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer) As String

        ' Takes all three key parts as required arguments, which are only read, yet any part
        ' passed as 0 is still dropped from the WHERE, so all zeros returns every row rather than
        ' none.
        Dim Sql As New StringBuilder

        ' Select Columns
        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       ChequeEmDepositoCCBancaria.Cd_DepositoCCBancaria,")
        Sql.AppendLine("       ChequeEmDepositoCCBancaria.Cd_PessoaUsuaria,")
        Sql.AppendLine("       ChequeEmDepositoCCBancaria.Ic_Sincronizado,")
        Sql.AppendLine("       ChequeEmDepositoCCBancaria.No_Recebimento,")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        Sql.AppendLine("FROM   ChequeEmDepositoCCBancaria")

        Dim Where As Boolean

        ' Obtém a partir da chave primária
        If CdDepositoCCBancaria <> Nothing Then

            If Not Where Then

                Sql.AppendLine("WHERE    ")
                Where = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("ChequeEmDepositoCCBancaria.Cd_DepositoCCBancaria=@CdDepositoCCBancaria")

        End If


        ' Obtém a partir da chave primária
        If CdPessoaUsuaria <> Nothing Then

            If Not Where Then

                Sql.AppendLine("WHERE    ")
                Where = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("ChequeEmDepositoCCBancaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If


        ' Obtém a partir da chave primária
        If NoRecebimento <> Nothing Then

            If Not Where Then

                Sql.AppendLine("WHERE    ")
                Where = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("ChequeEmDepositoCCBancaria.No_Recebimento=@NoRecebimento")

        End If

        Return Sql.ToString()

    End Function

    ''' <summary>Existe ChequeEmDepositoCCBancaria</summary>
    Friend Shared Function _existeSQLSelect(ByRef CdDepositoCCBancaria As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer) As String

        ' Returns no checksum, and lists Cd_PessoaUsuaria before Cd_DepositoCCBancaria, unlike the
        ' other selects, which matters to any reader going by column position.
        Dim Sql As New StringBuilder

        ' Select Columns
        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       ChequeEmDepositoCCBancaria.Cd_PessoaUsuaria,")
        Sql.AppendLine("       ChequeEmDepositoCCBancaria.Cd_DepositoCCBancaria,")
        Sql.AppendLine("       ChequeEmDepositoCCBancaria.Ic_Sincronizado,")
        Sql.AppendLine("       ChequeEmDepositoCCBancaria.No_Recebimento")

        Sql.AppendLine("FROM   ChequeEmDepositoCCBancaria")

        Dim Where As Boolean

        ' Obtém a partir da chave primária
        If CdDepositoCCBancaria <> Nothing Then

            If Not Where Then

                Sql.AppendLine("WHERE    ")
                Where = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("ChequeEmDepositoCCBancaria.Cd_DepositoCCBancaria=@CdDepositoCCBancaria")

        End If


        ' Obtém a partir da chave primária
        If CdPessoaUsuaria <> Nothing Then

            If Not Where Then

                Sql.AppendLine("WHERE    ")
                Where = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("ChequeEmDepositoCCBancaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If


        ' Obtém a partir da chave primária
        If NoRecebimento <> Nothing Then

            If Not Where Then

                Sql.AppendLine("WHERE    ")
                Where = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("ChequeEmDepositoCCBancaria.No_Recebimento=@NoRecebimento")

        End If

        Return Sql.ToString()

    End Function

    ''' <summary>Obter CheckSum de ChequeEmDepositoCCBancaria</summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdDepositoCCBancaria As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer) As String

        ' Returns one checksum per matching row under the same zero-means-unused filters, so a
        ' partial key yields several checksums.
        Dim Sql As New StringBuilder

        ' CheckSum
        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        Sql.AppendLine("FROM   ChequeEmDepositoCCBancaria")

        Dim Where As Boolean

        ' Obtém a partir da chave primária
        If CdDepositoCCBancaria <> Nothing Then

            If Not Where Then

                Sql.AppendLine("WHERE    ")
                Where = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("ChequeEmDepositoCCBancaria.Cd_DepositoCCBancaria=@CdDepositoCCBancaria")

        End If


        ' Obtém a partir da chave primária
        If CdPessoaUsuaria <> Nothing Then

            If Not Where Then

                Sql.AppendLine("WHERE    ")
                Where = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("ChequeEmDepositoCCBancaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If


        ' Obtém a partir da chave primária
        If NoRecebimento <> Nothing Then

            If Not Where Then

                Sql.AppendLine("WHERE    ")
                Where = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("ChequeEmDepositoCCBancaria.No_Recebimento=@NoRecebimento")

        End If

        Return Sql.ToString()

    End Function

#End Region


#Region "Manutenção"

    ''' <summary>Inserir ChequeEmDepositoCCBancaria</summary>
    Friend Shared Function _consultarSQLInsert() As String

        ' Declara
        Dim Sql As New StringBuilder

        ' Obter
        Sql.AppendLine("INSERT INTO ChequeEmDepositoCCBancaria")
        ' Column and VALUES lists must stay in the same order, since values bind by position.
        ' These parameters use underscore names such as @Cd_DepositoCCBancaria, unlike the
        ' @CdDepositoCCBancaria of the selects, so reads and writes bind different parameter
        ' names.
        Sql.AppendLine("           (Cd_DepositoCCBancaria")
        Sql.AppendLine("           ,Cd_PessoaUsuaria")
        Sql.AppendLine("           ,Ic_Sincronizado")
        Sql.AppendLine("           ,No_Recebimento)")
        Sql.AppendLine("VALUES")
        Sql.AppendLine("           (@Cd_DepositoCCBancaria")
        Sql.AppendLine("           ,@Cd_PessoaUsuaria")
        Sql.AppendLine("           ,@Ic_Sincronizado")
        Sql.AppendLine("           ,@No_Recebimento)")

        Return Sql.ToString

    End Function

    ''' <summary>Atualizar ChequeEmDepositoCCBancaria</summary>
    Friend Shared Function _consultarSQLUpdate() As String

        ' Declara
        Dim Sql As New StringBuilder

        ' Obter

        Sql.AppendLine("Update ChequeEmDepositoCCBancaria")
        ' Only Ic_Sincronizado is set, so no key part can be changed by this statement. The record
        ' PAF checksum is computed from that flag, so it must be regenerated after this update for
        ' the record validation to return 0.
        Sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        Sql.AppendLine("WHERE  Cd_DepositoCCBancaria = @Cd_DepositoCCBancaria")
        Sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Sql.AppendLine("       And No_Recebimento = @No_Recebimento")

        Return Sql.ToString

    End Function

    ''' <summary>Excluir ChequeEmDepositoCCBancaria</summary>
    Friend Shared Function _consultarSQLDelete() As String

        ' Declara
        Dim Sql As New StringBuilder

        ' Obter
        Sql.AppendLine("DELETE ")
        Sql.AppendLine("FROM   ChequeEmDepositoCCBancaria")
        ' Unlike the selects, all three key parts are always in the WHERE and compared exactly, so
        ' a 0 here matches a stored 0 rather than being ignored.
        Sql.AppendLine("WHERE  Cd_DepositoCCBancaria = @Cd_DepositoCCBancaria")
        Sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Sql.AppendLine("       And No_Recebimento = @No_Recebimento")

        Return Sql.ToString

    End Function

#End Region


#Region "PAF/Criptografia"

    ' Update para gerar o checksum cripografado na tabela
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update ChequeEmDepositoCCBancaria")
        ' The checksum combines a fixed text with Ic_Sincronizado alone, so changes to other
        ' columns leave it matching. A key with no matching row updates nothing.
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca', Ic_Sincronizado)")
        SQL.AppendLine("WHERE  Cd_DepositoCCBancaria = @Cd_DepositoCCBancaria")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Recebimento = @No_Recebimento")

        Return SQL.ToString

    End Function

    ' Update para gerar o checksum cripografado na tabela ChequeEmDepositoCCBancaria
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        ' With 12 rows this stores 12. It updates nothing if the 'ChequeEmDepositoCCBancaria' row
        ' is missing from CheckSumTabela, so that row has to be inserted first.
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ChequeEmDepositoCCBancaria)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'ChequeEmDepositoCCBancaria'")

        Return SQL.ToString

    End Function

    ' Select para validar se os registros na tabela esta correta
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        ' Stored 12 with two rows inserted since and no refresh gives 2, so the count update must
        ' run after every insert or delete for this to stay 0. The result is NULL when the
        ' CheckSumTabela row is missing.
        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'ChequeEmDepositoCCBancaria') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   ChequeEmDepositoCCBancaria")

        Return SQL.ToString

    End Function

    ' Select para validar se o registro na tabela esta correto
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        ' Recomputes the flag's checksum with the same fixed text and subtracts it from the stored
        ' value, so 0 means Ic_Sincronizado is unchanged since the record PAF update. A NULL
        ' stored value gives NULL, and an unmatched key returns no row.
        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca', Ic_Sincronizado)")
        SQL.AppendLine("FROM   ChequeEmDepositoCCBancaria")
        SQL.AppendLine("WHERE  Cd_DepositoCCBancaria = @Cd_DepositoCCBancaria")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Recebimento = @No_Recebimento")

        Return SQL.ToString

    End Function

#End Region

End Class
