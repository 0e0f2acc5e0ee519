' Builds SQL text for the MensagemModuloSistema table, which holds messages addressed to a
' computer and a named module, together with a reply and a completion flag. The text supports
' generic selects, insert, update and delete, the reading of a computer's pending queue, replying
' to or removing a single message, and refilling the 'MedidorDeTanque' queue. Every method is
' Shared and only returns text, and the caller binds the @ parameters it names. Messages carry no
' numeric key, so single-message statements find their row by Nm_Computador, Nm_ModuloSistema and
' the exact Ds_Mensagem text together.
Imports BriviLio.Valor.Comum
Imports System.Text

Friend Class MensagemModuloSistemaDALSQL

#Region "CarregarComboBox"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQLCommand As New System.Text.StringBuilder

        Return SQLCommand.ToString

    End Function
#End Region

#Region "Consultar"

    Friend Shared Function _consultarSQLSelect(Optional ByVal NmComputador As String = "", Optional NmModuloSistema As String = "", Optional IcConcluido As Integer = -1) As String

        '-->Declara a Query
        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("SELECT ")
        'Fim Carrega os atributos do objeto
        SQLCommand.AppendLine("       MensagemModuloSistema.Ds_Mensagem,")
        SQLCommand.AppendLine("       MensagemModuloSistema.Ds_RespostaMensagem,")
        SQLCommand.AppendLine("       MensagemModuloSistema.Ic_Concluido,")
        SQLCommand.AppendLine("       MensagemModuloSistema.Nm_Computador,")
        SQLCommand.AppendLine("       MensagemModuloSistema.Nm_ModuloSistema,")
        SQLCommand.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        '-->Declara a FROM
        SQLCommand.AppendLine("FROM   MensagemModuloSistema")

        Dim AddAnd As Boolean
        ' In Visual Basic a Nothing string compares equal to String.Empty, so passing Nothing also
        ' drops this filter.
        If NmComputador <> String.Empty Then
            If Not AddAnd Then
                SQLCommand.AppendLine("WHERE    ")
                AddAnd = True
            Else
                SQLCommand.AppendLine("         And ")
            End If
            SQLCommand.AppendLine("MensagemModuloSistema.Nm_Computador=@NmComputador")
        End If

        If NmModuloSistema <> String.Empty Then
            If Not AddAnd Then
                SQLCommand.AppendLine("WHERE    ")
                AddAnd = True
            Else
                SQLCommand.AppendLine("         And ")
            End If
            SQLCommand.AppendLine("MensagemModuloSistema.Nm_ModuloSistema=@NmModuloSistema")
        End If

        ' Because only -1 means "no filter", both 0 and 1 (and any other value) add the
        ' Ic_Concluido condition.
        If Not IcConcluido = -1 Then
            If Not AddAnd Then
                SQLCommand.AppendLine("WHERE    ")
                AddAnd = True
            Else
                SQLCommand.AppendLine("         And ")
            End If
            SQLCommand.AppendLine("MensagemModuloSistema.Ic_Concluido=@IcConcluido")
        End If

        Return SQLCommand.ToString
    End Function

    ''' <summary>
    ''' Has no WHERE clause, so it returns every message with its checksum, in the same column order
    ''' as _consultarSQLSelect.
    ''' </summary>
    Friend Shared Function _obterSQLSelect() As String

        '-->Declara a Query
        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("SELECT ")
        'Fim Carrega os atributos do objeto
        SQLCommand.AppendLine("       MensagemModuloSistema.Ds_Mensagem,")
        SQLCommand.AppendLine("       MensagemModuloSistema.Ds_RespostaMensagem,")
        SQLCommand.AppendLine("       MensagemModuloSistema.Ic_Concluido,")
        SQLCommand.AppendLine("       MensagemModuloSistema.Nm_Computador,")
        SQLCommand.AppendLine("       MensagemModuloSistema.Nm_ModuloSistema,")
        SQLCommand.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        '-->Declara a FROM
        SQLCommand.AppendLine("FROM   MensagemModuloSistema")

        Return SQLCommand.ToString
    End Function

    ''' <summary>
    ''' Reads the whole table without the checksum column, and lists Nm_Computador first. Code that
    ''' reads columns by position must follow this order.
    ''' </summary>
    Friend Shared Function _existeSQLSelect() As String

        '-->Declara a Query
        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("SELECT ")
        'Fim Carrega os atributos do objeto
        SQLCommand.AppendLine("       MensagemModuloSistema.Nm_Computador,")
        SQLCommand.AppendLine("       MensagemModuloSistema.Ds_Mensagem,")
        SQLCommand.AppendLine("       MensagemModuloSistema.Ds_RespostaMensagem,")
        SQLCommand.AppendLine("       MensagemModuloSistema.Ic_Concluido,")
        SQLCommand.AppendLine("       MensagemModuloSistema.Nm_ModuloSistema")
        '-->Declara a FROM
        SQLCommand.AppendLine("FROM   MensagemModuloSistema")

        Return SQLCommand.ToString
    End Function

    ''' <summary>
    ''' Returns one checksum per message row over all of its columns. These are the same values the
    ''' full selects alias as No_CheckSum.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect() As String

        '-->Declara a Query
        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("SELECT ")
        'Fim Carrega os atributos do objeto
        SQLCommand.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        '-->Declara a FROM
        SQLCommand.AppendLine("FROM   MensagemModuloSistema")

        Return SQLCommand.ToString
    End Function

#End Region

#Region "Inserir"

    ''' <summary>
    ''' Inserts six columns, including Ic_Sincronizado, which none of the selects in this class
    ''' return. The caller binds the underscore-named parameters.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("INSERT INTO MensagemModuloSistema")
        SQLCommand.AppendLine("           (Ds_Mensagem")
        SQLCommand.AppendLine("           ,Ds_RespostaMensagem")
        SQLCommand.AppendLine("           ,Ic_Concluido")
        SQLCommand.AppendLine("           ,Nm_Computador")
        SQLCommand.AppendLine("           ,Ic_Sincronizado")
        SQLCommand.AppendLine("           ,Nm_ModuloSistema)")
        SQLCommand.AppendLine("VALUES")
        SQLCommand.AppendLine("           (@Ds_Mensagem")
        SQLCommand.AppendLine("           ,@Ds_RespostaMensagem")
        SQLCommand.AppendLine("           ,@Ic_Concluido")
        SQLCommand.AppendLine("           ,@Nm_Computador")
        SQLCommand.AppendLine("           ,@Ic_Sincronizado")
        SQLCommand.AppendLine("           ,@Nm_ModuloSistema)")

        Return SQLCommand.ToString

    End Function

#End Region

#Region "Atualizar"

    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQLCommand As New System.Text.StringBuilder


        SQLCommand.AppendLine("Update MensagemModuloSistema")
        SQLCommand.AppendLine("SET    Ds_Mensagem = @Ds_Mensagem")
        SQLCommand.AppendLine("      ,Ds_RespostaMensagem = @Ds_RespostaMensagem")
        SQLCommand.AppendLine("      ,Ic_Concluido = @Ic_Concluido")
        SQLCommand.AppendLine("      ,Nm_Computador = @Nm_Computador")
        SQLCommand.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQLCommand.AppendLine("      ,Nm_ModuloSistema = @Nm_ModuloSistema")

        Return SQLCommand.ToString

    End Function

#End Region

#Region "Excluir"

    Friend Shared Function _consultarSQLDelete() As String

        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("DELETE ")
        SQLCommand.AppendLine("FROM   MensagemModuloSistema")

        Return SQLCommand.ToString

    End Function

#End Region

#Region "MensagemModuloSistema"

    ''' <summary>
    ''' Reads the messages for one computer and module that have Ic_Concluido 0. Messages built by
    ''' _incluirMensagemModuloSistemaSQL begin with hh:mi:ss, so ordering by Ds_Mensagem follows
    ''' their time of day.
    ''' </summary>
    Friend Shared Function SelectObterFilaDeMensagemSQL() As String

        Dim SQLCommand As New System.Text.StringBuilder


        SQLCommand.AppendLine("SELECT   Ds_Mensagem,")
        SQLCommand.AppendLine("         Ic_Concluido")
        SQLCommand.AppendLine("FROM     MensagemModuloSistema")
        SQLCommand.AppendLine("WHERE    Nm_Computador =@Nm_Computador")
        SQLCommand.AppendLine("         And Nm_ModuloSistema =@Nm_ModuloSistema")
        SQLCommand.AppendLine("         And Ic_Concluido =").Append(0)
        SQLCommand.AppendLine("ORDER BY Ds_Mensagem")

        Return SQLCommand.ToString
    End Function

    ''' <summary>
    ''' Stores the reply and the new completion flag. Ds_Mensagem acts as part of the key, so every
    ''' row with the same computer, module and message text receives the same reply.
    ''' </summary>
    Friend Shared Function ResponderMensagemSQLUpdate() As String

        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("UPDATE  MensagemModuloSistema")
        SQLCommand.AppendLine("SET     Ds_RespostaMensagem =@Ds_RespostaMensagem")
        SQLCommand.AppendLine("       ,Ic_Concluido = @Ic_Concluido")
        SQLCommand.AppendLine("WHERE   Nm_Computador =@Nm_Computador")
        SQLCommand.AppendLine("        And Nm_ModuloSistema =@Nm_ModuloSistema")
        SQLCommand.AppendLine("        And Ds_Mensagem =@Ds_Mensagem")

        Return SQLCommand.ToString
    End Function

    ''' <summary>
    ''' Removes the messages that match on computer, module and exact message text. Identical texts
    ''' for the same computer and module are all removed together.
    ''' </summary>
    Friend Shared Function ResponderMensagemSQLDelete() As String

        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("DELETE MensagemModuloSistema")
        SQLCommand.AppendLine("WHERE  Nm_Computador =@Nm_Computador")
        SQLCommand.AppendLine("       And Nm_ModuloSistema =@Nm_ModuloSistema")
        SQLCommand.AppendLine("       And Ds_Mensagem =@Ds_Mensagem")

        Return SQLCommand.ToString
    End Function

#End Region

#Region "DebugCheckSum"

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim SQLCommand As New System.Text.StringBuilder


        Return SQLCommand.ToString
    End Function

    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQLCommand As New System.Text.StringBuilder

        Return SQLCommand.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQLCommand As New System.Text.StringBuilder

        Return SQLCommand.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQLCommand As New System.Text.StringBuilder


        Return SQLCommand.ToString
    End Function

#End Region


#Region "MensagemModuloSistema"

    Friend Shared Function _excluirMensagemModuloSistemaSQL(ByVal NmModuloSistema As String) As String
        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("DELETE")
        SQLCommand.AppendLine("FROM MensagemModuloSistema")
        SQLCommand.AppendLine("WHERE    Nm_ModuloSistema =@NmModuloSistema")
        SQLCommand.AppendLine("")

        Return SQLCommand.ToString
    End Function

    ''' <summary>
    ''' Builds the same batch as MedidorDeTanqueDALSQL._incluirMensagemModuloSistemaSQL: it deletes
    ''' all 'MedidorDeTanque' messages, then inserts one pending message per meter and tank pair of
    ''' the user. If the two copies are to keep producing the same messages, a change to one needs
    ''' the same change in the other.
    ''' </summary>
    Friend Shared Function _incluirMensagemModuloSistemaSQL(ByVal NoTanque As Integer) As String
        Dim SQLCommand As New System.Text.StringBuilder

        SQLCommand.AppendLine("DELETE")
        SQLCommand.AppendLine("FROM MensagemModuloSistema")
        SQLCommand.AppendLine("WHERE    Nm_ModuloSistema = 'MedidorDeTanque'")
        SQLCommand.AppendLine("")
        SQLCommand.AppendLine("INSERT INTO MensagemModuloSistema (Nm_Computador,Nm_ModuloSistema,Ds_Mensagem,Ic_Concluido)")
        SQLCommand.AppendLine("SELECT  MedidorDeTanque.Nm_Computador,")
        SQLCommand.AppendLine("       'MedidorDeTanque',")
        SQLCommand.AppendLine("        CONVERT(Varchar,GETDATE(),108) + ';' + 'MedirTanque;' + CONVERT(Varchar,Tanque.No_Tanque) As Ds_Mensagem,")
        SQLCommand.AppendLine("        0 As Ic_Concluido")
        SQLCommand.AppendLine("FROM    MedidorDeTanque")
        SQLCommand.AppendLine("        INNER JOIN Tanque ON Tanque.Cd_PessoaUsuaria = MedidorDeTanque.Cd_PessoaUsuaria")
        SQLCommand.AppendLine("        INNER JOIN SisTubulacao ON SisTubulacao.Cd_PessoaUsuaria = Tanque.Cd_PessoaUsuaria")
        SQLCommand.AppendLine("                                And SisTubulacao.Cd_SisTubulacao = Tanque.Cd_SisTubulacao")
        SQLCommand.AppendLine("WHERE Tanque.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        ' When NoTanque is 0 or less, every tank of the user is queued and @NoTanque must not be
        ' needed. Otherwise only that tank number is queued.
        If NoTanque > 0 Then
            SQLCommand.AppendLine("      And Tanque.No_Tanque =@NoTanque")
        End If


        Return SQLCommand.ToString
    End Function

#End Region

End Class
