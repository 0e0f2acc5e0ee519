' Builds SQL text for the MedidorDeTanque table as plain strings: filtered selects, insert, update
' and delete, checksum bookkeeping, and a batch that queues tank-measurement messages. Every
' method is Shared and returns text only, so the caller runs it and must bind each @ parameter the
' text names. The select builders share one pattern: a zero key drops that filter, and a local
' flag decides whether the next condition starts with WHERE or And. The write statements identify
' a row by Cd_MedidorDeTanque together with Cd_PessoaUsuaria. The checksum methods work in pairs:
' one stores a value and the other subtracts a freshly computed value from it.
Imports BriviLio.Valor.Comum
Imports System.Math
Imports System.Text

Friend Class MedidorDeTanqueDALSQL

#Region "CarregarComboBox"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQLCommand As New System.Text.StringBuilder

        Return SQLCommand.ToString

    End Function
#End Region

#Region "Consultar"

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdMedidorDeTanque As Integer = 0, Optional CdPessoaUsuaria As Integer = 0) As String

        '-->Declara a Query
        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("SELECT ")
        'Fim Carrega os atributos do objeto
        SQLCommand.AppendLine("       MedidorDeTanque.Cd_MedidorDeTanque,")
        SQLCommand.AppendLine("       MedidorDeTanque.Cd_ModeloMedidorDeTanque,")
        SQLCommand.AppendLine("       MedidorDeTanque.Cd_PessoaUsuaria,")
        SQLCommand.AppendLine("       MedidorDeTanque.Ic_Sincronizado,")
        SQLCommand.AppendLine("       MedidorDeTanque.Nm_Computador,")
        SQLCommand.AppendLine("       MedidorDeTanque.No_IP,")
        SQLCommand.AppendLine("       MedidorDeTanque.No_PortaAutomacao,")
        SQLCommand.AppendLine("       MedidorDeTanque.No_PortaMedidor,")

        ' BINARY_CHECKSUM(*) covers every column of the row, so No_CheckSum changes when any
        ' stored column changes. The comma on the line above keeps it valid as the last select
        ' item.
        SQLCommand.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        '-->Declara a FROM
        SQLCommand.AppendLine("FROM   MedidorDeTanque")

        ' AddAnd starts as False, so the first active filter writes WHERE and any later one writes
        ' And. For example, 5 and 9 give "WHERE Cd_MedidorDeTanque=@CdMedidorDeTanque And
        ' Cd_PessoaUsuaria=@CdPessoaUsuaria". The arguments 0 and 9 give "WHERE
        ' Cd_PessoaUsuaria=@CdPessoaUsuaria" alone.
        Dim AddAnd As Boolean
        ' Zero is the "no filter" value, so a row whose key really is 0 cannot be selected on that
        ' key.
        If Not CdMedidorDeTanque = 0 Then
            If Not AddAnd Then
                SQLCommand.AppendLine("WHERE    ")
                AddAnd = True
            Else
                SQLCommand.AppendLine("         And ")
            End If
            SQLCommand.AppendLine("MedidorDeTanque.Cd_MedidorDeTanque=@CdMedidorDeTanque")
        End If

        If Not CdPessoaUsuaria = 0 Then
            If Not AddAnd Then
                SQLCommand.AppendLine("WHERE    ")
                AddAnd = True
            Else
                SQLCommand.AppendLine("         And ")
            End If
            SQLCommand.AppendLine("MedidorDeTanque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQLCommand.ToString
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect for the same two keys. The ByRef arguments are
    ''' only read, never assigned, so the caller's variables come back unchanged. Zero again drops
    ''' the matching condition.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdMedidorDeTanque As Int32, ByRef CdPessoaUsuaria As Int32) As String

        '-->Declara a Query
        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("SELECT ")
        'Fim Carrega os atributos do objeto
        SQLCommand.AppendLine("       MedidorDeTanque.Cd_MedidorDeTanque,")
        SQLCommand.AppendLine("       MedidorDeTanque.Cd_ModeloMedidorDeTanque,")
        SQLCommand.AppendLine("       MedidorDeTanque.Cd_PessoaUsuaria,")
        SQLCommand.AppendLine("       MedidorDeTanque.Ic_Sincronizado,")
        SQLCommand.AppendLine("       MedidorDeTanque.Nm_Computador,")
        SQLCommand.AppendLine("       MedidorDeTanque.No_IP,")
        SQLCommand.AppendLine("       MedidorDeTanque.No_PortaAutomacao,")
        SQLCommand.AppendLine("       MedidorDeTanque.No_PortaMedidor,")

        SQLCommand.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        '-->Declara a FROM
        SQLCommand.AppendLine("FROM   MedidorDeTanque")

        Dim AddAnd As Boolean
        If Not CdMedidorDeTanque = 0 Then
            If Not AddAnd Then
                SQLCommand.AppendLine("WHERE    ")
                AddAnd = True
            Else
                SQLCommand.AppendLine("         And ")
            End If
            SQLCommand.AppendLine("MedidorDeTanque.Cd_MedidorDeTanque=@CdMedidorDeTanque")
        End If

        If Not CdPessoaUsuaria = 0 Then
            If Not AddAnd Then
                SQLCommand.AppendLine("WHERE    ")
                AddAnd = True
            Else
                SQLCommand.AppendLine("         And ")
            End If
            SQLCommand.AppendLine("MedidorDeTanque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQLCommand.ToString
    End Function

    ''' <summary>
    ''' Same filters as the other selects, but without the checksum column and with Cd_PessoaUsuaria
    ''' listed first. Code that reads columns by position must follow this order rather than the one
    ''' used by _obterSQLSelect.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdMedidorDeTanque As Int32, ByRef CdPessoaUsuaria As Int32) As String

        '-->Declara a Query
        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("SELECT ")
        'Fim Carrega os atributos do objeto
        SQLCommand.AppendLine("       MedidorDeTanque.Cd_PessoaUsuaria,")
        SQLCommand.AppendLine("       MedidorDeTanque.Cd_MedidorDeTanque,")
        SQLCommand.AppendLine("       MedidorDeTanque.Cd_ModeloMedidorDeTanque,")
        SQLCommand.AppendLine("       MedidorDeTanque.Ic_Sincronizado,")
        SQLCommand.AppendLine("       MedidorDeTanque.Nm_Computador,")
        SQLCommand.AppendLine("       MedidorDeTanque.No_IP,")
        SQLCommand.AppendLine("       MedidorDeTanque.No_PortaAutomacao,")
        SQLCommand.AppendLine("       MedidorDeTanque.No_PortaMedidor")
        '-->Declara a FROM
        SQLCommand.AppendLine("FROM   MedidorDeTanque")

        Dim AddAnd As Boolean
        If Not CdMedidorDeTanque = 0 Then
            If Not AddAnd Then
                SQLCommand.AppendLine("WHERE    ")
                AddAnd = True
            Else
                SQLCommand.AppendLine("         And ")
            End If
            SQLCommand.AppendLine("MedidorDeTanque.Cd_MedidorDeTanque=@CdMedidorDeTanque")
        End If

        If Not CdPessoaUsuaria = 0 Then
            If Not AddAnd Then
                SQLCommand.AppendLine("WHERE    ")
                AddAnd = True
            Else
                SQLCommand.AppendLine("         And ")
            End If
            SQLCommand.AppendLine("MedidorDeTanque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQLCommand.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum, one row per matching table row. It uses the same
    ''' BINARY_CHECKSUM(*) expression that the full selects alias as No_CheckSum, so for the same
    ''' row and unchanged data the two values agree.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdMedidorDeTanque As Int32, ByRef CdPessoaUsuaria As Int32) As String

        '-->Declara a Query
        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("SELECT ")
        'Fim Carrega os atributos do objeto
        SQLCommand.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        '-->Declara a FROM
        SQLCommand.AppendLine("FROM   MedidorDeTanque")

        Dim AddAnd As Boolean
        If Not CdMedidorDeTanque = 0 Then
            If Not AddAnd Then
                SQLCommand.AppendLine("WHERE    ")
                AddAnd = True
            Else
                SQLCommand.AppendLine("         And ")
            End If
            SQLCommand.AppendLine("MedidorDeTanque.Cd_MedidorDeTanque=@CdMedidorDeTanque")
        End If

        If Not CdPessoaUsuaria = 0 Then
            If Not AddAnd Then
                SQLCommand.AppendLine("WHERE    ")
                AddAnd = True
            Else
                SQLCommand.AppendLine("         And ")
            End If
            SQLCommand.AppendLine("MedidorDeTanque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQLCommand.ToString
    End Function

#End Region

#Region "Inserir"

    Friend Shared Function _consultarSQLInsert() As String

        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("INSERT INTO MedidorDeTanque")
        SQLCommand.AppendLine("           (Cd_MedidorDeTanque")
        SQLCommand.AppendLine("           ,Cd_ModeloMedidorDeTanque")
        SQLCommand.AppendLine("           ,Cd_PessoaUsuaria")
        SQLCommand.AppendLine("           ,Ic_Sincronizado")
        SQLCommand.AppendLine("           ,Nm_Computador")
        SQLCommand.AppendLine("           ,No_IP")
        SQLCommand.AppendLine("           ,No_PortaAutomacao")
        SQLCommand.AppendLine("           ,No_PortaMedidor)")
        SQLCommand.AppendLine("VALUES")
        SQLCommand.AppendLine("           (@Cd_MedidorDeTanque")
        SQLCommand.AppendLine("           ,@Cd_ModeloMedidorDeTanque")
        SQLCommand.AppendLine("           ,@Cd_PessoaUsuaria")
        SQLCommand.AppendLine("           ,@Ic_Sincronizado")
        SQLCommand.AppendLine("           ,@Nm_Computador")
        SQLCommand.AppendLine("           ,@No_IP")
        SQLCommand.AppendLine("           ,@No_PortaAutomacao")
        SQLCommand.AppendLine("           ,@No_PortaMedidor)")

        Return SQLCommand.ToString

    End Function

#End Region

#Region "Atualizar"

    ''' <summary>
    ''' The two keys appear only in the WHERE clause, never in SET, so this statement can change
    ''' every other column but cannot move a row to another key pair. If no row matches both keys,
    ''' nothing is updated.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("Update MedidorDeTanque")
        SQLCommand.AppendLine("SET    Cd_ModeloMedidorDeTanque = @Cd_ModeloMedidorDeTanque")
        SQLCommand.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQLCommand.AppendLine("      ,Nm_Computador = @Nm_Computador")
        SQLCommand.AppendLine("      ,No_IP = @No_IP")
        SQLCommand.AppendLine("      ,No_PortaAutomacao = @No_PortaAutomacao")
        SQLCommand.AppendLine("      ,No_PortaMedidor  = @No_PortaMedidor")
        SQLCommand.AppendLine("WHERE  Cd_MedidorDeTanque = @Cd_MedidorDeTanque")
        SQLCommand.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQLCommand.ToString

    End Function

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Removes at most the rows that match both keys. The caller binds the underscore-named
    ''' parameters, as with the update.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("DELETE ")
        SQLCommand.AppendLine("FROM   MedidorDeTanque")
        SQLCommand.AppendLine("WHERE  Cd_MedidorDeTanque = @Cd_MedidorDeTanque")
        SQLCommand.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQLCommand.ToString

    End Function

#End Region

#Region "DebugCheckSum"

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM over a fixed literal and a fixed subset of
    ''' columns for one row. Only columns named in this list affect the stored value.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("Update MedidorDeTanque")
        ' This literal and column list must stay identical to the ones in
        ' _selectValidarCheckSumDeRegistroPAFSQL. If they differ, the validation subtraction stops
        ' returning 0 even for rows that have not changed.
        SQLCommand.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'" _
                                        & ",Cd_ModeloMedidorDeTanque" & vbNewLine _
                                        & "      ,Ic_Sincronizado" & vbNewLine _
                                        & "      ,Nm_Computador" & vbNewLine _
                                        & "      ,No_IP" & vbNewLine _
                                        & "      ,No_PortaAutomacao)"
                                 )
        SQLCommand.AppendLine("WHERE  Cd_MedidorDeTanque = @Cd_MedidorDeTanque")
        SQLCommand.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQLCommand.ToString
    End Function

    ''' <summary>
    ''' Records the current row count of MedidorDeTanque in the CheckSumTabela row whose Nm_Tabela
    ''' is 'MedidorDeTanque'. If that row does not exist, nothing is written.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("UPDATE CheckSumTabela")
        SQLCommand.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM MedidorDeTanque)")
        SQLCommand.AppendLine("WHERE  Nm_Tabela = 'MedidorDeTanque'")

        Return SQLCommand.ToString

    End Function

    ''' <summary>
    ''' Returns the current row count minus the count last stored by
    ''' _selectUpDateCheckSumDeTabelaPAFSQL. For example, a stored 10 with 11 rows now gives 1, and
    ''' an unchanged count gives 0. If the CheckSumTabela row is missing, the subquery yields NULL
    ''' and so does the difference.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQLCommand.AppendLine("                             FROM   CheckSumTabela")
        SQLCommand.AppendLine("                            WHERE  Nm_Tabela = 'MedidorDeTanque') As Qt_DiferencaCheckSum")
        SQLCommand.AppendLine("FROM   MedidorDeTanque")

        Return SQLCommand.ToString
    End Function

    ''' <summary>
    ''' Recomputes the same checksum as _selectUpDateCheckSumDeRegistroPAFSQL for one row and
    ''' subtracts it from the stored No_ChecksumPAF. The result is 0 when none of the listed columns
    ''' has changed since the last store, and a nonzero difference otherwise. If no row matches the
    ''' keys, no row is returned.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'" _
                                        & ",Cd_ModeloMedidorDeTanque" & vbNewLine _
                                        & "      ,Ic_Sincronizado" & vbNewLine _
                                        & "      ,Nm_Computador" & vbNewLine _
                                        & "      ,No_IP" & vbNewLine _
                                        & "      ,No_PortaAutomacao)"
                                 )
        SQLCommand.AppendLine("FROM   MedidorDeTanque")
        SQLCommand.AppendLine("WHERE  Cd_MedidorDeTanque = @Cd_MedidorDeTanque")
        SQLCommand.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQLCommand.ToString
    End Function


#End Region

#Region "MedidorDeTanque"

    Friend Shared Function _incluirMensagemModuloSistemaSQL(ByVal NoTanque As Integer) As String
        Dim SQLCommand As New System.Text.StringBuilder

        ' The delete has no user or computer filter, so it clears every 'MedidorDeTanque' message
        ' before the insert adds the new ones.
        SQLCommand.AppendLine("DELETE")
        SQLCommand.AppendLine("FROM MensagemModuloSistema")
        SQLCommand.AppendLine("WHERE    Nm_ModuloSistema = 'MedidorDeTanque'")
        SQLCommand.AppendLine("")
        SQLCommand.AppendLine("INSERT INTO MensagemModuloSistema (Nm_Computador,Nm_ModuloSistema,Ds_Mensagem,Ic_Concluido)")
        SQLCommand.AppendLine("SELECT  MedidorDeTanque.Nm_Computador,")
        SQLCommand.AppendLine("       'MedidorDeTanque',")
        ' CONVERT style 108 gives the time as hh:mi:ss. At 14:05:09 for tank 3 the message reads
        ' "14:05:09;MedirTanque;3".
        SQLCommand.AppendLine("        CONVERT(Varchar,GETDATE(),108) + ';' + 'MedirTanque;' + CONVERT(Varchar,Tanque.No_Tanque) As Ds_Mensagem,")
        SQLCommand.AppendLine("        0 As Ic_Concluido")
        SQLCommand.AppendLine("FROM    MedidorDeTanque")
        ' The meter joins on Cd_PessoaUsuaria alone, so each meter of that user is paired with
        ' each of the user's tanks. The SisTubulacao join keeps only tanks that have a matching
        ' SisTubulacao row for the same user.
        SQLCommand.AppendLine("        INNER JOIN Tanque ON Tanque.Cd_PessoaUsuaria = MedidorDeTanque.Cd_PessoaUsuaria")
        SQLCommand.AppendLine("        INNER JOIN SisTubulacao ON SisTubulacao.Cd_PessoaUsuaria = Tanque.Cd_PessoaUsuaria")
        SQLCommand.AppendLine("                                And SisTubulacao.Cd_SisTubulacao = Tanque.Cd_SisTubulacao")
        SQLCommand.AppendLine("WHERE Tanque.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        ' A value of 0 or less leaves out the tank condition and queues messages for all of the
        ' user's tanks.
        If NoTanque > 0 Then
            SQLCommand.AppendLine("      And Tanque.No_Tanque =@NoTanque")
        End If

        Return SQLCommand.ToString
    End Function

#End Region

End Class
