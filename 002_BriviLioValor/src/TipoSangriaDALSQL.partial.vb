' Builds the SQL text for TipoSangria rows: a filtered listing, a fetch and an existence check by
' the pair Cd_PessoaUsuaria/Cd_TipoSangria, a checksum-only read, insert, update and delete. It
' also builds statements that stamp and compare a per-row value in No_CheckSumPAF and a per-table
' row count in CheckSumTabela. Each function only assembles and returns a string, so the caller
' must create the command and bind parameters whose names match the placeholders. Those names
' differ by statement: the filtered selects use @CdPessoaUsuaria and @CdTipoSangria, while insert,
' update, delete and the checksum statements use @Cd_PessoaUsuaria and @Cd_TipoSangria.
Imports System.Text

''' <summary>
''' Every member is a Friend Shared function that returns SQL text, so the class holds no state and
''' the order of calls does not matter.
''' </summary>
Friend Class TipoSangriaDALSQL

    ''' <summary>
    ''' Create the SQL command for the Identifier query.
    ''' </summary>    
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim _sql As New StringBuilder

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Create the SQL command for the list query.
    ''' </summary>    
    Friend Shared Function _consultarSQLSelect( _
                    Optional ByVal CdPessoaUsuaria As Int32 = 0,
                    Optional ByVal CdTipoSangria As Int32 = 0,
                    Optional ByVal NmTipoSangria As String = "",
                    Optional ByVal IcAtivo As Integer = -1) As String

        ' The select list names each table column explicitly and adds one computed column, so a
        ' reader of the result sees fourteen stored values plus No_CheckSum.
        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       TipoSangria.Cd_Agencia,")
        _sql.AppendLine("       TipoSangria.Cd_Banco,")
        _sql.AppendLine("       TipoSangria.Cd_Conta,")
        _sql.AppendLine("       TipoSangria.Cd_PessoaUsuaria,")
        _sql.AppendLine("       TipoSangria.Cd_TipoSangria,")
        _sql.AppendLine("       TipoSangria.Ds_Identificacao,")
        _sql.AppendLine("       TipoSangria.Ic_Ativo,")
        _sql.AppendLine("       TipoSangria.Ic_ExigirIdentificacao,")
        _sql.AppendLine("       TipoSangria.Ic_PermitidoCheque,")
        _sql.AppendLine("       TipoSangria.Ic_PermitidoEspecie,")
        _sql.AppendLine("       TipoSangria.Ic_PermitidoRecebiveis,")
        _sql.AppendLine("       TipoSangria.Ic_Sincronizado,")
        _sql.AppendLine("       TipoSangria.Nm_TipoSangria,")
        _sql.AppendLine("       TipoSangria.No_DestinoValoresEmEspecie,")
        ' BINARY_CHECKSUM(*) is computed over all columns of the row, including any not listed
        ' above, so a change to the stored row will usually give a different No_CheckSum than an
        ' earlier read.
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   TipoSangria")

        ' _where records whether "WHERE" has been written; the first active filter gets "WHERE"
        ' and each later one gets "And". For example, CdPessoaUsuaria=5, CdTipoSangria=0,
        ' NmTipoSangria="AB%" and IcAtivo=1 give WHERE Cd_PessoaUsuaria, And Upper(Nm_TipoSangria)
        ' Like, And Ic_Ativo. With all defaults, no WHERE is written and every row is listed.
        Dim _where As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoSangria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoSangria <> 0 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoSangria.Cd_TipoSangria=@CdTipoSangria")
        End If
        ' Trim means a name made only of spaces counts as no filter. A Nothing argument raises an
        ' exception at Trim instead of skipping the filter.
        If NmTipoSangria.Trim <> "" Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            ' Only the column is upper-cased; the bound value is used as given, so any wildcards
            ' and the letter case of the pattern come from the caller.
            _sql.AppendLine("Upper(TipoSangria.Nm_TipoSangria) Like @NmTipoSangria")
        End If

        ' -1 is the "no filter" sentinel, so both 0 and 1 (or any other value) add an Ic_Ativo
        ' condition.
        If IcAtivo <> -1 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoSangria.Ic_Ativo =@IcAtivo")
        End If

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Cria o comando SQL para obter dados utilizando a chave única.
    ''' </summary>    
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoSangria As Int32) As String
        ' Same select list as the listing, filtered only by the two key parts. The ByRef arguments
        ' are only read here. A zero in either part drops that condition, and with both zero the
        ' statement returns every row.
        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       TipoSangria.Cd_Agencia,")
        _sql.AppendLine("       TipoSangria.Cd_Banco,")
        _sql.AppendLine("       TipoSangria.Cd_Conta,")
        _sql.AppendLine("       TipoSangria.Cd_PessoaUsuaria,")
        _sql.AppendLine("       TipoSangria.Cd_TipoSangria,")
        _sql.AppendLine("       TipoSangria.Ds_Identificacao,")
        _sql.AppendLine("       TipoSangria.Ic_Ativo,")
        _sql.AppendLine("       TipoSangria.Ic_ExigirIdentificacao,")
        _sql.AppendLine("       TipoSangria.Ic_PermitidoCheque,")
        _sql.AppendLine("       TipoSangria.Ic_PermitidoEspecie,")
        _sql.AppendLine("       TipoSangria.Ic_PermitidoRecebiveis,")
        _sql.AppendLine("       TipoSangria.Ic_Sincronizado,")
        _sql.AppendLine("       TipoSangria.Nm_TipoSangria,")
        _sql.AppendLine("       TipoSangria.No_DestinoValoresEmEspecie,")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   TipoSangria")

        Dim _where As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoSangria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoSangria <> 0 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoSangria.Cd_TipoSangria=@CdTipoSangria")
        End If

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Cria o comando SQL para existência ou não dos dados utilizando a chave única.
    ''' </summary>    
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoSangria As Int32) As String
        ' Returns the same stored columns as _obterSQLSelect, with Cd_PessoaUsuaria placed first
        ' and without No_CheckSum. The same zero rule applies to the key parts.
        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       TipoSangria.Cd_PessoaUsuaria,")
        _sql.AppendLine("       TipoSangria.Cd_Agencia,")
        _sql.AppendLine("       TipoSangria.Cd_Banco,")
        _sql.AppendLine("       TipoSangria.Cd_Conta,")
        _sql.AppendLine("       TipoSangria.Cd_TipoSangria,")
        _sql.AppendLine("       TipoSangria.Ds_Identificacao,")
        _sql.AppendLine("       TipoSangria.Ic_Ativo,")
        _sql.AppendLine("       TipoSangria.Ic_ExigirIdentificacao,")
        _sql.AppendLine("       TipoSangria.Ic_PermitidoCheque,")
        _sql.AppendLine("       TipoSangria.Ic_PermitidoEspecie,")
        _sql.AppendLine("       TipoSangria.Ic_PermitidoRecebiveis,")
        _sql.AppendLine("       TipoSangria.Ic_Sincronizado,")
        _sql.AppendLine("       TipoSangria.Nm_TipoSangria,")
        _sql.AppendLine("       TipoSangria.No_DestinoValoresEmEspecie")
        _sql.AppendLine("FROM   TipoSangria")

        Dim _where As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoSangria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoSangria <> 0 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoSangria.Cd_TipoSangria=@CdTipoSangria")
        End If

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Cria o comando SQL para obter dados utilizando a chave única.
    ''' </summary>    
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoSangria As Int32) As String
        ' Reads only BINARY_CHECKSUM(*) under the same key filters as _obterSQLSelect, so the
        ' value can be compared with the No_CheckSum column returned by an earlier fetch of the
        ' row.
        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   TipoSangria")

        Dim _where As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoSangria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoSangria <> 0 Then
            If Not _where Then
                _sql.AppendLine("WHERE    ")
                _where = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("TipoSangria.Cd_TipoSangria=@CdTipoSangria")
        End If

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Cria o comando SQL para a inserção de um registro.
    ''' </summary>    
    Friend Shared Function _consultarSQLInsert() As String
        ' Every column, including both key parts, is supplied through a parameter; no key value is
        ' generated by this statement.
        Dim _sql As New StringBuilder

        _sql.AppendLine("INSERT INTO TipoSangria")
        _sql.AppendLine("           (Cd_Agencia")
        _sql.AppendLine("           ,Cd_Banco")
        _sql.AppendLine("           ,Cd_Conta")
        _sql.AppendLine("           ,Cd_PessoaUsuaria")
        _sql.AppendLine("           ,Cd_TipoSangria")
        _sql.AppendLine("           ,Ds_Identificacao")
        _sql.AppendLine("           ,Ic_Ativo")
        _sql.AppendLine("           ,Ic_ExigirIdentificacao")
        _sql.AppendLine("           ,Ic_PermitidoCheque")
        _sql.AppendLine("           ,Ic_PermitidoEspecie")
        _sql.AppendLine("           ,Ic_PermitidoRecebiveis")
        _sql.AppendLine("           ,Ic_Sincronizado")
        _sql.AppendLine("           ,Nm_TipoSangria")
        _sql.AppendLine("           ,No_DestinoValoresEmEspecie)")
        _sql.AppendLine("VALUES")
        _sql.AppendLine("           (@Cd_Agencia")
        _sql.AppendLine("           ,@Cd_Banco")
        _sql.AppendLine("           ,@Cd_Conta")
        _sql.AppendLine("           ,@Cd_PessoaUsuaria")
        _sql.AppendLine("           ,@Cd_TipoSangria")
        _sql.AppendLine("           ,@Ds_Identificacao")
        _sql.AppendLine("           ,@Ic_Ativo")
        _sql.AppendLine("           ,@Ic_ExigirIdentificacao")
        _sql.AppendLine("           ,@Ic_PermitidoCheque")
        _sql.AppendLine("           ,@Ic_PermitidoEspecie")
        _sql.AppendLine("           ,@Ic_PermitidoRecebiveis")
        _sql.AppendLine("           ,@Ic_Sincronizado")
        _sql.AppendLine("           ,@Nm_TipoSangria")
        _sql.AppendLine("           ,@No_DestinoValoresEmEspecie)")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Cria o comando SQL para a alteração de um registro.
    ''' </summary>    
    Friend Shared Function _consultarSQLUpdate() As String
        ' Only non-key columns are set and the key appears only in WHERE, so this statement cannot
        ' change a row's key. An absent key affects zero rows without raising an error.
        Dim _sql As New StringBuilder

        _sql.AppendLine("Update TipoSangria")
        _sql.AppendLine("SET    Cd_Agencia = @Cd_Agencia")
        _sql.AppendLine("      ,Cd_Banco = @Cd_Banco")
        _sql.AppendLine("      ,Cd_Conta = @Cd_Conta")
        _sql.AppendLine("      ,Ds_Identificacao = @Ds_Identificacao")
        _sql.AppendLine("      ,Ic_Ativo = @Ic_Ativo")
        _sql.AppendLine("      ,Ic_ExigirIdentificacao = @Ic_ExigirIdentificacao")
        _sql.AppendLine("      ,Ic_PermitidoCheque = @Ic_PermitidoCheque")
        _sql.AppendLine("      ,Ic_PermitidoEspecie = @Ic_PermitidoEspecie")
        _sql.AppendLine("      ,Ic_PermitidoRecebiveis = @Ic_PermitidoRecebiveis")
        _sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _sql.AppendLine("      ,Nm_TipoSangria = @Nm_TipoSangria")
        _sql.AppendLine("      ,No_DestinoValoresEmEspecie = @No_DestinoValoresEmEspecie")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And Cd_TipoSangria = @Cd_TipoSangria")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Cria o comando SQL para a exclusão de um registro.
    ''' </summary>    
    Friend Shared Function _consultarSQLDelete() As String
        Dim _sql As New StringBuilder

        ' Unlike the selects, there is no zero sentinel here: both key parameters are always part
        ' of the condition, so a key part bound as 0 matches only rows actually stored with 0.
        _sql.AppendLine("DELETE ")
        _sql.AppendLine("FROM   TipoSangria")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And Cd_TipoSangria = @Cd_TipoSangria")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Cria o comando SQL para o PAF
    ''' </summary>    
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        ' Writes into No_CheckSumPAF a BINARY_CHECKSUM taken over a fixed string literal and the
        ' row's non-key columns, for the single row chosen by the full key.
        ' _selectValidarCheckSumDeRegistroPAFSQL recomputes the same expression to compare against
        ' it.
        Dim _sql As New StringBuilder

        _sql.AppendLine("Update TipoSangria")
        _sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_Agencia")
        _sql.AppendLine("      ,Cd_Banco")
        _sql.AppendLine("      ,Cd_Conta")
        _sql.AppendLine("      ,Ds_Identificacao")
        _sql.AppendLine("      ,Ic_Ativo")
        _sql.AppendLine("      ,Ic_ExigirIdentificacao")
        _sql.AppendLine("      ,Ic_PermitidoCheque")
        _sql.AppendLine("      ,Ic_PermitidoEspecie")
        _sql.AppendLine("      ,Ic_PermitidoRecebiveis")
        _sql.AppendLine("      ,Ic_Sincronizado")
        _sql.AppendLine("      ,Nm_TipoSangria")
        _sql.AppendLine("      ,No_DestinoValoresEmEspecie")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And Cd_TipoSangria = @Cd_TipoSangria")

        Return _sql.ToString
    End Function


    ''' <summary>
    ''' Cria o comando SQL para o PAF
    ''' </summary>    
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim _sql As New StringBuilder

        ' Stores the current row count of TipoSangria in the CheckSumTabela row named
        ' 'TipoSangria'. If that row does not exist, the update affects nothing.
        _sql.AppendLine("UPDATE CheckSumTabela")
        _sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TipoSangria)")
        _sql.AppendLine("WHERE  Nm_Tabela = 'TipoSangria'")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Cria o comando SQL para o PAF
    ''' </summary>    
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim _sql As New StringBuilder

        ' Gives the live row count minus the stored count. For example, 12 rows against a stored
        ' 12 give 0, and a row added without refreshing the stored value gives 1. If there is no
        ' 'TipoSangria' row in CheckSumTabela, the subquery is NULL, so the result is NULL.
        _sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        _sql.AppendLine("                             FROM   CheckSumTabela")
        _sql.AppendLine("                            WHERE  Nm_Tabela = 'TipoSangria') As Qt_DiferencaCheckSum")
        _sql.AppendLine("FROM   TipoSangria")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Cria o comando SQL para o PAF
    ''' </summary>    
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim _sql As New StringBuilder

        ' Subtracts the freshly computed row checksum from the stored No_ChecksumPAF. A result of
        ' 0 means the listed columns hash to the same value as when the row was stamped.
        _sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_Agencia")
        _sql.AppendLine("      ,Cd_Banco")
        _sql.AppendLine("      ,Cd_Conta")
        _sql.AppendLine("      ,Ds_Identificacao")
        _sql.AppendLine("      ,Ic_Ativo")
        _sql.AppendLine("      ,Ic_ExigirIdentificacao")
        _sql.AppendLine("      ,Ic_PermitidoCheque")
        _sql.AppendLine("      ,Ic_PermitidoEspecie")
        _sql.AppendLine("      ,Ic_PermitidoRecebiveis")
        _sql.AppendLine("      ,Ic_Sincronizado")
        _sql.AppendLine("      ,Nm_TipoSangria")
        _sql.AppendLine("      ,No_DestinoValoresEmEspecie")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And Cd_TipoSangria = @Cd_TipoSangria")

        Return _sql.ToString
    End Function

End Class
