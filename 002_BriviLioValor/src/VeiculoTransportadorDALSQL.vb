Friend Class VeiculoTransportadorDALSQL

    ''' <summary>
    ''' Returns a batch that reads and advances the 'Cd_VeiculoTransportador' counter in
    ''' SequenciadorGeral in one transaction. The new code is the counter's text with
    ''' Parametro.No_BD's text appended, converted to integer. For example, counter 15 and No_BD 3
    ''' give '15' + '3' = '153', returned as 153. A long enough concatenation exceeds the integer
    ''' range and makes the conversion fail.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim StrStatement As New System.Text.StringBuilder

        StrStatement.AppendLine("BEGIN TRANSACTION")
        StrStatement.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' UPDLOCK with HOLDLOCK keeps the counter row locked from this read until COMMIT, so a
        ' concurrent batch waits instead of reading the same counter value.
        StrStatement.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
        StrStatement.AppendLine("WHERE  Nm_Atributo = 'Cd_VeiculoTransportador'")
        ' The increment runs after the SELECT, so the returned code is built from the value before
        ' it is advanced.
        StrStatement.AppendLine("UPDATE SequenciadorGeral ")
        StrStatement.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        StrStatement.AppendLine("WHERE  Nm_Atributo = 'Cd_VeiculoTransportador'")
        StrStatement.AppendLine("COMMIT TRANSACTION")

        Return StrStatement.ToString()

    End Function

    ''' <summary>
    ''' Both filters are optional: a code of 0 and an empty placa each mean that filter is skipped.
    ''' With neither, the statement returns every row. With both, the two conditions are joined by
    ''' And under a single WHERE.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdVeiculoTransportador As Int32 = 0,
                                               Optional ByVal DsPlaca As String = "") As String

        Dim StrStatement As New System.Text.StringBuilder

        StrStatement.AppendLine("SELECT ")
        StrStatement.AppendLine("       VeiculoTransportador.Cd_UF,")
        StrStatement.AppendLine("       VeiculoTransportador.Cd_VeiculoTransportador,")
        StrStatement.AppendLine("       VeiculoTransportador.Ds_Placa,")
        StrStatement.AppendLine("       VeiculoTransportador.Ds_Renavam,")
        StrStatement.AppendLine("       VeiculoTransportador.Ic_Sincronizado,")
        StrStatement.AppendLine("       VeiculoTransportador.No_Propriedade,")
        ' The CASE has no ELSE, so a No_Propriedade value other than 1 or 2 yields NULL in
        ' Ds_Propriedade. The same holds for the other three description columns below.
        StrStatement.AppendLine("       Case VeiculoTransportador.No_Propriedade When 1 Then 'PROPRIA'")
        StrStatement.AppendLine("                                                When 2 Then 'TERCEIRO'")
        StrStatement.AppendLine("       End As Ds_Propriedade,")
        StrStatement.AppendLine("       VeiculoTransportador.No_TipoCarroceria,")
        StrStatement.AppendLine("       Case VeiculoTransportador.No_TipoCarroceria When 0 Then 'NÃO APLICAVEL'")
        StrStatement.AppendLine("                                                   When 1 Then 'ABERTA'")
        StrStatement.AppendLine("                                                   When 2 Then 'FECHADABAU'")
        StrStatement.AppendLine("                                                   When 3 Then 'GRANELERA'")
        StrStatement.AppendLine("                                                   When 4 Then 'PORTA CONTAINER'")
        StrStatement.AppendLine("                                                   When 5 Then 'SIDER'")
        StrStatement.AppendLine("       End As Ds_TipoCarroceria,")
        StrStatement.AppendLine("       VeiculoTransportador.No_TipoRodado,")
        StrStatement.AppendLine("       Case VeiculoTransportador.No_TipoRodado When 1 Then 'TRUCk'")
        StrStatement.AppendLine("                                               When 2 Then 'TOCO'")
        StrStatement.AppendLine("                                               When 3 Then 'CAVALO MECÂNICO'")
        StrStatement.AppendLine("                                               When 4 Then 'VAN'")
        StrStatement.AppendLine("                                               When 5 Then 'UTILITÁRIO'")
        StrStatement.AppendLine("                                               When 6 Then 'OUTROS'")
        StrStatement.AppendLine("       End As Ds_TipoRodado,")
        StrStatement.AppendLine("       VeiculoTransportador.No_TipoVeiculo,")
        StrStatement.AppendLine("       Case VeiculoTransportador.No_TipoVeiculo When 0 Then 'AGREGADO'")
        StrStatement.AppendLine("                                                When 1 Then 'INDEPENDENTE'")
        StrStatement.AppendLine("                                                When 2 Then 'OUTROS'")
        StrStatement.AppendLine("       End As Ds_TipoVeiculo,")
        StrStatement.AppendLine("       VeiculoTransportador.Qt_CapacidadeKg,")
        StrStatement.AppendLine("       VeiculoTransportador.Qt_CapacidadeM3,")
        StrStatement.AppendLine("       VeiculoTransportador.Qt_TaraKg,")
        ' BINARY_CHECKSUM(*) is computed over all columns of the stored row, not just the ones
        ' listed above. A change to any column changes the value compared with later reads.
        StrStatement.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        StrStatement.AppendLine("FROM   VeiculoTransportador")

        ' Nothing assigned to a Boolean is False, so the first filter appended opens the WHERE
        ' clause and any later one is prefixed with And.
        Dim BlnWhere As Boolean = Nothing

        If CdVeiculoTransportador <> 0 Then
            If Not BlnWhere Then
                StrStatement.AppendLine("WHERE    ")
                BlnWhere = True
            Else
                StrStatement.AppendLine("         And ")
            End If
            ' The value is bound as @CdVeiculoTransportador, without the underscore used by the
            ' insert, update and delete statements.
            StrStatement.AppendLine("VeiculoTransportador.Cd_VeiculoTransportador=@CdVeiculoTransportador")
        End If

        ' In Visual Basic, string comparison treats Nothing as equal to String.Empty, so a Nothing
        ' placa also skips this filter.
        If DsPlaca <> String.Empty Then
            If Not BlnWhere Then
                StrStatement.AppendLine("WHERE    ")
                BlnWhere = True
            Else
                StrStatement.AppendLine("         And ")
            End If
            StrStatement.AppendLine("VeiculoTransportador.Ds_Placa=@Ds_Placa")
        End If

        Return StrStatement.ToString()

    End Function

    ''' <summary>
    ''' Returns the same columns, descriptions and checksum as the consultation SELECT, filtered
    ''' only by code. A code of 0 adds no WHERE and returns every row. The argument is passed ByRef
    ''' but is only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdVeiculoTransportador As Int32) As String

        Dim StrStatement As New System.Text.StringBuilder

        StrStatement.AppendLine("SELECT ")
        StrStatement.AppendLine("       VeiculoTransportador.Cd_UF,")
        StrStatement.AppendLine("       VeiculoTransportador.Cd_VeiculoTransportador,")
        StrStatement.AppendLine("       VeiculoTransportador.Ds_Placa,")
        StrStatement.AppendLine("       VeiculoTransportador.Ds_Renavam,")
        StrStatement.AppendLine("       VeiculoTransportador.Ic_Sincronizado,")
        StrStatement.AppendLine("       VeiculoTransportador.No_Propriedade,")
        StrStatement.AppendLine("       Case VeiculoTransportador.No_Propriedade When 1 Then 'PROPRIA'")
        StrStatement.AppendLine("                                                When 2 Then 'TERCEIRO'")
        StrStatement.AppendLine("       End As Ds_Propriedade,")
        StrStatement.AppendLine("       VeiculoTransportador.No_TipoCarroceria,")
        StrStatement.AppendLine("       Case VeiculoTransportador.No_TipoCarroceria When 0 Then 'NÃO APLICAVEL'")
        StrStatement.AppendLine("                                                   When 1 Then 'ABERTA'")
        StrStatement.AppendLine("                                                   When 2 Then 'FECHADABAU'")
        StrStatement.AppendLine("                                                   When 3 Then 'GRANELERA'")
        StrStatement.AppendLine("                                                   When 4 Then 'PORTA CONTAINER'")
        StrStatement.AppendLine("                                                   When 5 Then 'SIDER'")
        StrStatement.AppendLine("       End As Ds_TipoCarroceria,")
        StrStatement.AppendLine("       VeiculoTransportador.No_TipoRodado,")
        StrStatement.AppendLine("       Case VeiculoTransportador.No_TipoRodado When 1 Then 'TRUCk'")
        StrStatement.AppendLine("                                               When 2 Then 'TOCO'")
        StrStatement.AppendLine("                                               When 3 Then 'CAVALO MECÂNICO'")
        StrStatement.AppendLine("                                               When 4 Then 'VAN'")
        StrStatement.AppendLine("                                               When 5 Then 'UTILITÁRIO'")
        StrStatement.AppendLine("                                               When 6 Then 'OUTROS'")
        StrStatement.AppendLine("       End As Ds_TipoRodado,")
        StrStatement.AppendLine("       VeiculoTransportador.No_TipoVeiculo,")
        StrStatement.AppendLine("       Case VeiculoTransportador.No_TipoVeiculo When 0 Then 'AGREGADO'")
        StrStatement.AppendLine("                                                When 1 Then 'INDEPENDENTE'")
        StrStatement.AppendLine("                                                When 2 Then 'OUTROS'")
        StrStatement.AppendLine("       End As Ds_TipoVeiculo,")
        StrStatement.AppendLine("       VeiculoTransportador.Qt_CapacidadeKg,")
        StrStatement.AppendLine("       VeiculoTransportador.Qt_CapacidadeM3,")
        StrStatement.AppendLine("       VeiculoTransportador.Qt_TaraKg,")
        StrStatement.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        StrStatement.AppendLine("FROM   VeiculoTransportador")

        Dim BlnWhere As Boolean = Nothing

        If CdVeiculoTransportador <> 0 Then
            If Not BlnWhere Then
                StrStatement.AppendLine("WHERE    ")
                BlnWhere = True
            Else
                StrStatement.AppendLine("         And ")
            End If
            StrStatement.AppendLine("VeiculoTransportador.Cd_VeiculoTransportador=@CdVeiculoTransportador")
        End If

        Return StrStatement.ToString()

    End Function

    ''' <summary>
    ''' Returns the raw columns without the CASE descriptions or the checksum. As with the other
    ''' SELECTs, a code of 0 leaves the statement unfiltered.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdVeiculoTransportador As Int32) As String

        Dim StrStatement As New System.Text.StringBuilder

        StrStatement.AppendLine("SELECT ")
        StrStatement.AppendLine("       VeiculoTransportador.Cd_UF,")
        StrStatement.AppendLine("       VeiculoTransportador.Cd_VeiculoTransportador,")
        StrStatement.AppendLine("       VeiculoTransportador.Ds_Placa,")
        StrStatement.AppendLine("       VeiculoTransportador.Ds_Renavam,")
        StrStatement.AppendLine("       VeiculoTransportador.Ic_Sincronizado,")
        StrStatement.AppendLine("       VeiculoTransportador.No_Propriedade,")
        StrStatement.AppendLine("       VeiculoTransportador.No_TipoCarroceria,")
        StrStatement.AppendLine("       VeiculoTransportador.No_TipoRodado,")
        StrStatement.AppendLine("       VeiculoTransportador.No_TipoVeiculo,")
        StrStatement.AppendLine("       VeiculoTransportador.Qt_CapacidadeKg,")
        StrStatement.AppendLine("       VeiculoTransportador.Qt_CapacidadeM3,")
        StrStatement.AppendLine("       VeiculoTransportador.Qt_TaraKg")
        StrStatement.AppendLine("FROM   VeiculoTransportador")

        Dim BlnWhere As Boolean = Nothing

        If CdVeiculoTransportador <> 0 Then
            If Not BlnWhere Then
                StrStatement.AppendLine("WHERE    ")
                BlnWhere = True
            Else
                StrStatement.AppendLine("         And ")
            End If
            StrStatement.AppendLine("VeiculoTransportador.Cd_VeiculoTransportador=@CdVeiculoTransportador")
        End If

        Return StrStatement.ToString()

    End Function

    ''' <summary>
    ''' Returns only the row checksum for the given code, computed the same way as No_CheckSum in
    ''' the full SELECTs. A value read earlier can therefore be compared with the current one. With
    ''' a code of 0 there is no WHERE, and one checksum comes back per row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdVeiculoTransportador As Int32) As String

        Dim StrStatement As New System.Text.StringBuilder

        StrStatement.AppendLine("SELECT ")
        StrStatement.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        StrStatement.AppendLine("FROM   VeiculoTransportador")

        Dim BlnWhere As Boolean = Nothing

        If CdVeiculoTransportador <> 0 Then
            If Not BlnWhere Then
                StrStatement.AppendLine("WHERE    ")
                BlnWhere = True
            Else
                StrStatement.AppendLine("         And ")
            End If
            StrStatement.AppendLine("VeiculoTransportador.Cd_VeiculoTransportador=@CdVeiculoTransportador")
        End If

        Return StrStatement.ToString()

    End Function

    ''' <summary>
    ''' The twelve column names and the twelve parameters are listed in the same order and must stay
    ''' paired. Cd_VeiculoTransportador is supplied by the caller, so the table does not assign it.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim StrStatement As New System.Text.StringBuilder

        StrStatement.AppendLine("INSERT INTO VeiculoTransportador")
        StrStatement.AppendLine("           (Cd_UF")
        StrStatement.AppendLine("           ,Cd_VeiculoTransportador")
        StrStatement.AppendLine("           ,Ds_Placa")
        StrStatement.AppendLine("           ,Ds_Renavam")
        StrStatement.AppendLine("           ,Ic_Sincronizado")
        StrStatement.AppendLine("           ,No_Propriedade")
        StrStatement.AppendLine("           ,No_TipoCarroceria")
        StrStatement.AppendLine("           ,No_TipoRodado")
        StrStatement.AppendLine("           ,No_TipoVeiculo")
        StrStatement.AppendLine("           ,Qt_CapacidadeKg")
        StrStatement.AppendLine("           ,Qt_CapacidadeM3")
        StrStatement.AppendLine("           ,Qt_TaraKg)")
        StrStatement.AppendLine("VALUES")
        ' Every parameter named here must be bound before execution, including ones whose column
        ' may allow NULL. An unbound name makes the statement fail rather than defaulting.
        StrStatement.AppendLine("           (@Cd_UF")
        StrStatement.AppendLine("           ,@Cd_VeiculoTransportador")
        StrStatement.AppendLine("           ,@Ds_Placa")
        StrStatement.AppendLine("           ,@Ds_Renavam")
        StrStatement.AppendLine("           ,@Ic_Sincronizado")
        StrStatement.AppendLine("           ,@No_Propriedade")
        StrStatement.AppendLine("           ,@No_TipoCarroceria")
        StrStatement.AppendLine("           ,@No_TipoRodado")
        StrStatement.AppendLine("           ,@No_TipoVeiculo")
        StrStatement.AppendLine("           ,@Qt_CapacidadeKg")
        StrStatement.AppendLine("           ,@Qt_CapacidadeM3")
        StrStatement.AppendLine("           ,@Qt_TaraKg)")

        Return StrStatement.ToString()

    End Function

    ''' <summary>
    ''' Overwrites every non-key column of the row whose code matches. Any column not bound to a new
    ''' value must be resent with its current value. The key itself is never changed, because
    ''' Cd_VeiculoTransportador appears only in the WHERE clause.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim StrStatement As New System.Text.StringBuilder

        StrStatement.AppendLine("Update VeiculoTransportador")
        StrStatement.AppendLine("SET    Cd_UF = @Cd_UF")
        StrStatement.AppendLine("      ,Ds_Placa = @Ds_Placa")
        StrStatement.AppendLine("      ,Ds_Renavam = @Ds_Renavam")
        StrStatement.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        StrStatement.AppendLine("      ,No_Propriedade = @No_Propriedade")
        StrStatement.AppendLine("      ,No_TipoCarroceria = @No_TipoCarroceria")
        StrStatement.AppendLine("      ,No_TipoRodado = @No_TipoRodado")
        StrStatement.AppendLine("      ,No_TipoVeiculo = @No_TipoVeiculo")
        StrStatement.AppendLine("      ,Qt_CapacidadeKg = @Qt_CapacidadeKg")
        StrStatement.AppendLine("      ,Qt_CapacidadeM3 = @Qt_CapacidadeM3")
        StrStatement.AppendLine("      ,Qt_TaraKg = @Qt_TaraKg")
        ' A code matching no row updates nothing and raises no error, so a caller that needs to
        ' detect this must check the affected row count.
        StrStatement.AppendLine("WHERE  Cd_VeiculoTransportador = @Cd_VeiculoTransportador")

        Return StrStatement.ToString()

    End Function

    Friend Shared Function _consultarSQLDelete() As String

        Dim StrStatement As New System.Text.StringBuilder

        StrStatement.AppendLine("DELETE ")
        StrStatement.AppendLine("FROM   VeiculoTransportador")
        StrStatement.AppendLine("WHERE  Cd_VeiculoTransportador = @Cd_VeiculoTransportador")

        Return StrStatement.ToString()

    End Function

End Class
