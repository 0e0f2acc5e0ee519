' Builds the SQL command text for the ResumoEletronicoCartaoEDI table: a per-user
' highest-identifier lookup, filtered reads joined to the AdministradoraCartaoEDI and
' BandeiraCartaoEDI tables, an unjoined read, a checksum-only read, and parameterised insert,
' update and delete statements. Every function only returns text, so the caller must create the
' command and bind each named parameter the text contains. The read builders add a WHERE condition
' only for arguments that are non-zero or non-empty, so the parameters to bind depend on which
' arguments were passed. The reads use parameter names without underscores (@CdPessoaUsuaria),
' while insert, update and delete use underscored names (@Cd_PessoaUsuaria). Update and delete
' locate a row by Cd_PessoaUsuaria together with Id_ResumoEletronicoCartaoEDI.
Imports System.Text
''' <summary>
''' Holds no fields or state; every member is a Shared function that builds a fresh StringBuilder on
''' each call, so calls are independent of each other and of call order.
''' </summary>
Friend Class ResumoEletronicoCartaoEDIDALSQL

#Region "SQL Identificador"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim tTextoSQL As New StringBuilder

        ' Max over no rows yields NULL, and IsNull turns that into 0, so a user with no rows reads
        ' back 0 instead of a database null.
        tTextoSQL.AppendLine("Select IsNull(Max(Id_ResumoEletronicoCartaoEDI),0) As Id_ResumoEletronicoCartaoEDI")
        tTextoSQL.AppendLine("From   ResumoEletronicoCartaoEDI")
        ' The maximum is taken per user, not over the whole table, so the same identifier value
        ' can exist under different users.
        tTextoSQL.AppendLine("Where  ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @CdPessoaUsuaria")

        Return tTextoSQL.ToString

    End Function

#End Region

#Region "SQL Select"

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = 0, _
                                   Optional ByVal IdArquivoEDI As Int32 = 0, _
                                   Optional ByVal IdResumoEletronicoCartaoEDI As Int32 = 0, _
                                   Optional ByVal NmAdministradoraCartao As String = "", _
                                   Optional ByVal NmBandeira As String = "", _
                                   Optional ByVal NoEstabelecimento As Int32 = 0, _
                                   Optional ByVal NoLanCcBancaria As Int32 = 0, _
                                   Optional ByVal NoResumoDeVenda As Int32 = 0, _
                                   Optional ByVal NoTipoResumoVenda As Int32 = 0 _
                                   ) As String

        Dim tTextoSQL As New StringBuilder

        ' The column list and joins are identical to those in _obterSQLSelect, so both return rows
        ' of the same shape.
        tTextoSQL.AppendLine("SELECT ")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Ds_TipoResumoVenda,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Dt_CapturaTransacao,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Dt_Credito,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Dt_EmissaoArquivo,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Dt_ResumoVenda,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Id_ArquivoEDI,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_Agencia,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_Banco,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_Conta,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_Estabelecimento,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_LanCcBancaria,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_ResumoDeVenda,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_SequenciaArquivo,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_TipoResumoVenda,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Qt_ComprovanteVendaAceito,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Qt_ComprovanteVendaRejeitado,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Tx_Comissao,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Tx_Garantia,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Vl_Bruto,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Vl_Desconto,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Vl_Liquido,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Vl_Rejeitado,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Ic_Sincronizado,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Ic_Duplicado,")

        ' The two name columns come from the joined lookup tables, not from
        ' ResumoEletronicoCartaoEDI itself.
        tTextoSQL.AppendLine("       AdministradoraCartaoEDI.Nm_AdministradoraCartaoEDI,")
        tTextoSQL.AppendLine("       BandeiraCartaoEDI.Nm_BandeiraCartaoEDI,")


        ' In SQL Server, BINARY_CHECKSUM(*) covers every column of every table in the FROM clause,
        ' including the joined lookup rows, not only the columns listed above. It is the last
        ' select item, so it carries no trailing comma, while the line before it must keep one.
        tTextoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        tTextoSQL.AppendLine("FROM   ResumoEletronicoCartaoEDI")
        ' Both joins are INNER, so a summary row whose administrator or brand code has no matching
        ' lookup row is left out of the result.
        tTextoSQL.AppendLine("       INNER JOIN AdministradoraCartaoEDI On AdministradoraCartaoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI")
        tTextoSQL.AppendLine("       INNER JOIN BandeiraCartaoEDI On BandeiraCartaoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI")

        ' A Boolean starts False, so the first condition that applies writes WHERE and sets the
        ' flag, and every later condition writes And instead.
        Dim tAdicionouWhere As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not tAdicionouWhere Then
                ' The keyword and the condition go on separate lines through AppendLine; SQL
                ' treats the line breaks as ordinary whitespace.
                tTextoSQL.AppendLine("WHERE    ")
                tAdicionouWhere = True
            Else
                tTextoSQL.AppendLine("         And ")
            End If
            tTextoSQL.AppendLine("ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If IdArquivoEDI <> 0 Then
            If Not tAdicionouWhere Then
                tTextoSQL.AppendLine("WHERE    ")
                tAdicionouWhere = True
            Else
                tTextoSQL.AppendLine("         And ")
            End If
            tTextoSQL.AppendLine("ResumoEletronicoCartaoEDI.Id_ArquivoEDI=@IdArquivoEDI")
        End If

        If IdResumoEletronicoCartaoEDI <> 0 Then
            If Not tAdicionouWhere Then
                tTextoSQL.AppendLine("WHERE    ")
                tAdicionouWhere = True
            Else
                tTextoSQL.AppendLine("         And ")
            End If
            tTextoSQL.AppendLine("ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI=@IdResumoEletronicoCartaoEDI")
        End If

        If NoEstabelecimento <> 0 Then
            If Not tAdicionouWhere Then
                tTextoSQL.AppendLine("WHERE    ")
                tAdicionouWhere = True
            Else
                tTextoSQL.AppendLine("         And ")
            End If
            tTextoSQL.AppendLine("ResumoEletronicoCartaoEDI.No_Estabelecimento=@NoEstabelecimento")
        End If

        If NoLanCcBancaria <> 0 Then
            If Not tAdicionouWhere Then
                tTextoSQL.AppendLine("WHERE    ")
                tAdicionouWhere = True
            Else
                tTextoSQL.AppendLine("         And ")
            End If
            tTextoSQL.AppendLine("ResumoEletronicoCartaoEDI.No_LanCcBancaria=@NoLanCcBancaria")
        End If

        If NoResumoDeVenda <> 0 Then
            If Not tAdicionouWhere Then
                tTextoSQL.AppendLine("WHERE    ")
                tAdicionouWhere = True
            Else
                tTextoSQL.AppendLine("         And ")
            End If
            tTextoSQL.AppendLine("ResumoEletronicoCartaoEDI.No_ResumoDeVenda=@NoResumoDeVenda")
        End If

        If NoTipoResumoVenda <> 0 Then
            If Not tAdicionouWhere Then
                tTextoSQL.AppendLine("WHERE    ")
                tAdicionouWhere = True
            Else
                tTextoSQL.AppendLine("         And ")
            End If
            tTextoSQL.AppendLine("ResumoEletronicoCartaoEDI.No_TipoResumoVenda=@NoTipoResumoVenda")
        End If

        ' In Visual Basic, comparing a String with <> treats Nothing as equal to String.Empty, so
        ' both Nothing and "" skip this filter.
        If NmAdministradoraCartao <> String.Empty Then
            If Not tAdicionouWhere Then
                tTextoSQL.AppendLine("WHERE    ")
                tAdicionouWhere = True
            Else
                tTextoSQL.AppendLine("         And ")
            End If
            ' This filter uses LIKE, so any wildcards in the bound value act as patterns; without
            ' wildcards it matches only the exact name.
            tTextoSQL.AppendLine("AdministradoraCartaoEDI.Nm_AdministradoraCartaoEDI Like @NmAdministradoraCartao")
        End If

        If NmBandeira <> String.Empty Then
            If Not tAdicionouWhere Then
                tTextoSQL.AppendLine("WHERE    ")
                tAdicionouWhere = True
            Else
                tTextoSQL.AppendLine("         And ")
            End If
            ' Unlike the administrator name, the brand name is compared with plain equality, so
            ' wildcards in this value are matched literally.
            tTextoSQL.AppendLine("BandeiraCartaoEDI.Nm_BandeiraCartaoEDI=@NmBandeira")
        End If

        Return tTextoSQL.ToString
    End Function

    ''' <summary>
    ''' Builds the same joined read as _consultarSQLSelect, but restricted to at most the user and
    ''' identifier filters. The arguments are ByRef but are only read, never assigned. If both are
    ''' 0, no WHERE is emitted and all joined rows are returned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef IdResumoEletronicoCartaoEDI As Int32) As String

        Dim tTextoSQL As New StringBuilder

        tTextoSQL.AppendLine("SELECT ")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Ds_TipoResumoVenda,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Dt_CapturaTransacao,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Dt_Credito,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Dt_EmissaoArquivo,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Dt_ResumoVenda,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Id_ArquivoEDI,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_Agencia,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_Banco,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_Conta,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_Estabelecimento,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_LanCcBancaria,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_ResumoDeVenda,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_SequenciaArquivo,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_TipoResumoVenda,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Qt_ComprovanteVendaAceito,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Qt_ComprovanteVendaRejeitado,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Tx_Comissao,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Tx_Garantia,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Vl_Bruto,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Vl_Desconto,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Vl_Liquido,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Vl_Rejeitado,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Ic_Sincronizado,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Ic_Duplicado,")

        tTextoSQL.AppendLine("       AdministradoraCartaoEDI.Nm_AdministradoraCartaoEDI,")
        tTextoSQL.AppendLine("       BandeiraCartaoEDI.Nm_BandeiraCartaoEDI,")


        tTextoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        tTextoSQL.AppendLine("FROM   ResumoEletronicoCartaoEDI")
        tTextoSQL.AppendLine("       INNER JOIN AdministradoraCartaoEDI On AdministradoraCartaoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI")
        tTextoSQL.AppendLine("       INNER JOIN BandeiraCartaoEDI On BandeiraCartaoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI")

        Dim tAdicionouWhere As Boolean

        ' For an Int32, Nothing is 0, so this test is the same as CdPessoaUsuaria <> 0.
        If CdPessoaUsuaria <> Nothing Then
            If Not tAdicionouWhere Then
                tTextoSQL.AppendLine("WHERE    ")
                tAdicionouWhere = True
            Else
                tTextoSQL.AppendLine("         And ")
            End If
            tTextoSQL.AppendLine("ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' With both arguments set, the result is "WHERE Cd_PessoaUsuaria=@CdPessoaUsuaria And
        ' Id_ResumoEletronicoCartaoEDI=@IdResumoEletronicoCartaoEDI", which matches the pair that
        ' update and delete use as a key.
        If IdResumoEletronicoCartaoEDI <> Nothing Then
            If Not tAdicionouWhere Then
                tTextoSQL.AppendLine("WHERE    ")
                tAdicionouWhere = True
            Else
                tTextoSQL.AppendLine("         And ")
            End If
            tTextoSQL.AppendLine("ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI=@IdResumoEletronicoCartaoEDI")
        End If

        Return tTextoSQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the table's own columns, with no joins and no checksum. A row whose codes lack
    ''' lookup rows is therefore still found here, even though _obterSQLSelect leaves it out. The
    ''' filter rules are the same as in _obterSQLSelect: a 0 argument adds no condition.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef IdResumoEletronicoCartaoEDI As Int32) As String

        Dim tTextoSQL As New StringBuilder

        tTextoSQL.AppendLine("SELECT ")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Ds_TipoResumoVenda,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Dt_CapturaTransacao,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Dt_Credito,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Dt_EmissaoArquivo,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Dt_ResumoVenda,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Id_ArquivoEDI,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_Agencia,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_Banco,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_Conta,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_Estabelecimento,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_LanCcBancaria,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_ResumoDeVenda,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_SequenciaArquivo,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.No_TipoResumoVenda,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Qt_ComprovanteVendaAceito,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Qt_ComprovanteVendaRejeitado,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Tx_Comissao,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Tx_Garantia,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Vl_Bruto,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Vl_Desconto,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Vl_Liquido,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Vl_Rejeitado,")
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Ic_Sincronizado,")
        ' This is the last column, so it has no trailing comma, unlike the matching line in the
        ' joined reads.
        tTextoSQL.AppendLine("       ResumoEletronicoCartaoEDI.Ic_Duplicado")
        tTextoSQL.AppendLine("FROM   ResumoEletronicoCartaoEDI")

        Dim tAdicionouWhere As Boolean

        If CdPessoaUsuaria <> Nothing Then
            If Not tAdicionouWhere Then
                tTextoSQL.AppendLine("WHERE    ")
                tAdicionouWhere = True
            Else
                tTextoSQL.AppendLine("         And ")
            End If
            tTextoSQL.AppendLine("ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If IdResumoEletronicoCartaoEDI <> Nothing Then
            If Not tAdicionouWhere Then
                tTextoSQL.AppendLine("WHERE    ")
                tAdicionouWhere = True
            Else
                tTextoSQL.AppendLine("         And ")
            End If
            tTextoSQL.AppendLine("ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI=@IdResumoEletronicoCartaoEDI")
        End If

        Return tTextoSQL.ToString
    End Function

    ''' <summary>
    ''' Uses the same FROM, joins and filters as _obterSQLSelect, so for the same row
    ''' BINARY_CHECKSUM(*) gives the same value as the No_CheckSum column of the full reads. A
    ''' change to any column of the three joined rows usually changes the value, though different
    ''' data can collide on the same checksum.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef IdResumoEletronicoCartaoEDI As Int32) As String

        Dim tTextoSQL As New StringBuilder

        tTextoSQL.AppendLine("SELECT ")
        ' Only the checksum is selected, yet the * still covers all columns of the joined tables,
        ' because the select list does not narrow it.
        tTextoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        tTextoSQL.AppendLine("FROM   ResumoEletronicoCartaoEDI")
        ' The joins must match those in the full reads. Without them, the checksum would cover
        ' different columns and could not be compared with No_CheckSum.
        tTextoSQL.AppendLine("       INNER JOIN AdministradoraCartaoEDI On AdministradoraCartaoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI")
        tTextoSQL.AppendLine("       INNER JOIN BandeiraCartaoEDI On BandeiraCartaoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI")

        Dim tAdicionouWhere As Boolean

        If CdPessoaUsuaria <> Nothing Then
            If Not tAdicionouWhere Then
                tTextoSQL.AppendLine("WHERE    ")
                tAdicionouWhere = True
            Else
                tTextoSQL.AppendLine("         And ")
            End If
            tTextoSQL.AppendLine("ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If IdResumoEletronicoCartaoEDI <> Nothing Then
            If Not tAdicionouWhere Then
                tTextoSQL.AppendLine("WHERE    ")
                tAdicionouWhere = True
            Else
                tTextoSQL.AppendLine("         And ")
            End If
            tTextoSQL.AppendLine("ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI=@IdResumoEletronicoCartaoEDI")
        End If

        Return tTextoSQL.ToString
    End Function

#End Region

#Region "SQL Insert Update Delete"

    ''' <summary>
    ''' Inserts one row with all 28 columns bound by parameter, including
    ''' Id_ResumoEletronicoCartaoEDI. The identifier is therefore a value the caller supplies, not
    ''' one produced by this statement. The parameter names use underscores, unlike those in the
    ''' read builders.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim tTextoSQL As New StringBuilder

        tTextoSQL.AppendLine("INSERT INTO ResumoEletronicoCartaoEDI")
        tTextoSQL.AppendLine("           (Cd_PessoaUsuaria")
        tTextoSQL.AppendLine("           ,Ds_TipoResumoVenda")
        tTextoSQL.AppendLine("           ,Dt_CapturaTransacao")
        tTextoSQL.AppendLine("           ,Dt_Credito")
        tTextoSQL.AppendLine("           ,Dt_EmissaoArquivo")
        tTextoSQL.AppendLine("           ,Dt_ResumoVenda")
        tTextoSQL.AppendLine("           ,Id_ArquivoEDI")
        ' The identifier is inserted explicitly. Since _consultarSQLSelectIdentificador reads the
        ' highest value per user, the identifier is scoped to a user, not to the whole table.
        tTextoSQL.AppendLine("           ,Id_ResumoEletronicoCartaoEDI")
        tTextoSQL.AppendLine("           ,Cd_AdministradoraCartaoEDI")
        tTextoSQL.AppendLine("           ,Cd_BandeiraCartaoEDI")
        tTextoSQL.AppendLine("           ,No_Agencia")
        tTextoSQL.AppendLine("           ,No_Banco")
        tTextoSQL.AppendLine("           ,No_Conta")
        tTextoSQL.AppendLine("           ,No_Estabelecimento")
        tTextoSQL.AppendLine("           ,No_LanCcBancaria")
        tTextoSQL.AppendLine("           ,No_ResumoDeVenda")
        tTextoSQL.AppendLine("           ,No_SequenciaArquivo")
        tTextoSQL.AppendLine("           ,No_TipoResumoVenda")
        tTextoSQL.AppendLine("           ,Qt_ComprovanteVendaAceito")
        tTextoSQL.AppendLine("           ,Qt_ComprovanteVendaRejeitado")
        tTextoSQL.AppendLine("           ,Tx_Comissao")
        tTextoSQL.AppendLine("           ,Tx_Garantia")
        tTextoSQL.AppendLine("           ,Vl_Bruto")
        tTextoSQL.AppendLine("           ,Vl_Desconto")
        tTextoSQL.AppendLine("           ,Vl_Liquido")
        tTextoSQL.AppendLine("           ,Vl_Rejeitado")
        tTextoSQL.AppendLine("           ,Ic_Sincronizado")
        tTextoSQL.AppendLine("           ,Ic_Duplicado)")
        ' Values are matched to columns by position, so this list must stay in the same order as
        ' the column list above when either is edited.
        tTextoSQL.AppendLine("VALUES")
        tTextoSQL.AppendLine("           (@Cd_PessoaUsuaria")
        tTextoSQL.AppendLine("           ,@Ds_TipoResumoVenda")
        tTextoSQL.AppendLine("           ,@Dt_CapturaTransacao")
        tTextoSQL.AppendLine("           ,@Dt_Credito")
        tTextoSQL.AppendLine("           ,@Dt_EmissaoArquivo")
        tTextoSQL.AppendLine("           ,@Dt_ResumoVenda")
        tTextoSQL.AppendLine("           ,@Id_ArquivoEDI")
        tTextoSQL.AppendLine("           ,@Id_ResumoEletronicoCartaoEDI")
        tTextoSQL.AppendLine("           ,@Cd_AdministradoraCartaoEDI")
        tTextoSQL.AppendLine("           ,@Cd_BandeiraCartaoEDI")
        tTextoSQL.AppendLine("           ,@No_Agencia")
        tTextoSQL.AppendLine("           ,@No_Banco")
        tTextoSQL.AppendLine("           ,@No_Conta")
        tTextoSQL.AppendLine("           ,@No_Estabelecimento")
        tTextoSQL.AppendLine("           ,@No_LanCcBancaria")
        tTextoSQL.AppendLine("           ,@No_ResumoDeVenda")
        tTextoSQL.AppendLine("           ,@No_SequenciaArquivo")
        tTextoSQL.AppendLine("           ,@No_TipoResumoVenda")
        tTextoSQL.AppendLine("           ,@Qt_ComprovanteVendaAceito")
        tTextoSQL.AppendLine("           ,@Qt_ComprovanteVendaRejeitado")
        tTextoSQL.AppendLine("           ,@Tx_Comissao")
        tTextoSQL.AppendLine("           ,@Tx_Garantia")
        tTextoSQL.AppendLine("           ,@Vl_Bruto")
        tTextoSQL.AppendLine("           ,@Vl_Desconto")
        tTextoSQL.AppendLine("           ,@Vl_Liquido")
        tTextoSQL.AppendLine("           ,@Vl_Rejeitado")
        tTextoSQL.AppendLine("           ,@Ic_Sincronizado")
        tTextoSQL.AppendLine("           ,@Ic_Duplicado)")

        Return tTextoSQL.ToString
    End Function

    ''' <summary>
    ''' Overwrites every column except Cd_PessoaUsuaria and Id_ResumoEletronicoCartaoEDI, which
    ''' appear only in the WHERE clause; this statement therefore cannot change a row's user or
    ''' identifier. If no row matches the pair, the statement affects zero rows and SQL raises no
    ''' error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim tTextoSQL As New StringBuilder

        tTextoSQL.AppendLine("Update ResumoEletronicoCartaoEDI")
        tTextoSQL.AppendLine("SET    Ds_TipoResumoVenda = @Ds_TipoResumoVenda")
        tTextoSQL.AppendLine("      ,Dt_CapturaTransacao = @Dt_CapturaTransacao")
        tTextoSQL.AppendLine("      ,Dt_Credito = @Dt_Credito")
        tTextoSQL.AppendLine("      ,Dt_EmissaoArquivo = @Dt_EmissaoArquivo")
        tTextoSQL.AppendLine("      ,Dt_ResumoVenda = @Dt_ResumoVenda")
        tTextoSQL.AppendLine("      ,Id_ArquivoEDI = @Id_ArquivoEDI")
        tTextoSQL.AppendLine("      ,Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI")
        tTextoSQL.AppendLine("      ,Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI")
        tTextoSQL.AppendLine("      ,No_Agencia = @No_Agencia")
        tTextoSQL.AppendLine("      ,No_Banco = @No_Banco")
        tTextoSQL.AppendLine("      ,No_Conta = @No_Conta")
        tTextoSQL.AppendLine("      ,No_Estabelecimento = @No_Estabelecimento")
        tTextoSQL.AppendLine("      ,No_LanCcBancaria = @No_LanCcBancaria")
        tTextoSQL.AppendLine("      ,No_ResumoDeVenda = @No_ResumoDeVenda")
        tTextoSQL.AppendLine("      ,No_SequenciaArquivo = @No_SequenciaArquivo")
        tTextoSQL.AppendLine("      ,No_TipoResumoVenda = @No_TipoResumoVenda")
        tTextoSQL.AppendLine("      ,Qt_ComprovanteVendaAceito = @Qt_ComprovanteVendaAceito")
        tTextoSQL.AppendLine("      ,Qt_ComprovanteVendaRejeitado = @Qt_ComprovanteVendaRejeitado")
        tTextoSQL.AppendLine("      ,Tx_Comissao = @Tx_Comissao")
        tTextoSQL.AppendLine("      ,Tx_Garantia = @Tx_Garantia")
        tTextoSQL.AppendLine("      ,Vl_Bruto = @Vl_Bruto")
        tTextoSQL.AppendLine("      ,Vl_Desconto = @Vl_Desconto")
        tTextoSQL.AppendLine("      ,Vl_Liquido = @Vl_Liquido")
        tTextoSQL.AppendLine("      ,Vl_Rejeitado = @Vl_Rejeitado")
        tTextoSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        tTextoSQL.AppendLine("      ,Ic_Duplicado = @Ic_Duplicado")
        ' Both key columns are required because identifiers are assigned per user, so the
        ' identifier alone could match rows belonging to other users.
        tTextoSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        tTextoSQL.AppendLine("       And Id_ResumoEletronicoCartaoEDI = @Id_ResumoEletronicoCartaoEDI")

        Return tTextoSQL.ToString
    End Function

    ''' <summary>
    ''' Removes at most the rows that match both the user and the identifier; both parameters must
    ''' be bound, and a pair with no match deletes nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim tTextoSQL As New StringBuilder

        tTextoSQL.AppendLine("DELETE ")
        tTextoSQL.AppendLine("FROM   ResumoEletronicoCartaoEDI")
        ' The key condition is fixed text rather than built from arguments, so a 0 value here is
        ' compared literally instead of dropping the filter as the read builders do.
        tTextoSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        tTextoSQL.AppendLine("       And Id_ResumoEletronicoCartaoEDI = @Id_ResumoEletronicoCartaoEDI")

        Return tTextoSQL.ToString
    End Function

#End Region

End Class
