Friend Class GrupoUsuarioDALSQL

    ''' <summary>
    ''' Produces the next key as one more than the highest IdGrupoUsuario. IsNull turns the Max of
    ''' an empty table into 0, so the first group gets 1; with a current maximum of 7 the query
    ''' returns 8. NoLock means the read does not wait on other transactions and can see uncommitted
    ''' rows.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Select  IsNull(Max(IdGrupoUsuario),0) + 1")
        SQL.AppendLine("FROM    GrupoUsuario With (NoLock)")

        Return SQL.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal IdGrupoUsuario As Integer = 0, Optional ByVal NmGrupoUsuario As String = "") As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       GrupoUsuario.IdGrupoUsuario,")
        SQL.AppendLine("       GrupoUsuario.ClienteAlterar,")
        SQL.AppendLine("       GrupoUsuario.ClienteConsultar,")
        SQL.AppendLine("       GrupoUsuario.ClienteExcluir,")
        SQL.AppendLine("       GrupoUsuario.ClienteIncluir,")
        SQL.AppendLine("       GrupoUsuario.ComputadorAlterar,")
        SQL.AppendLine("       GrupoUsuario.ComputadorConsultar,")
        SQL.AppendLine("       GrupoUsuario.ComputadorExcluir,")
        SQL.AppendLine("       GrupoUsuario.ComputadorIncluir,")
        SQL.AppendLine("       GrupoUsuario.ConexaoAlterar,")
        SQL.AppendLine("       GrupoUsuario.ConexaoConsultar,")
        SQL.AppendLine("       GrupoUsuario.ConexaoExcluir,")
        SQL.AppendLine("       GrupoUsuario.ConexaoIncluir,")
        SQL.AppendLine("       GrupoUsuario.IcUsuarioAlterar,")
        SQL.AppendLine("       GrupoUsuario.IcUsuarioConsultar,")
        SQL.AppendLine("       GrupoUsuario.IcUsuarioExcluir,")
        SQL.AppendLine("       GrupoUsuario.IcUsuarioIncluir,")
        SQL.AppendLine("       GrupoUsuario.ModuloSistemaAlterar,")
        SQL.AppendLine("       GrupoUsuario.ModuloSistemaConsultar,")
        SQL.AppendLine("       GrupoUsuario.ModuloSistemaExcluir,")
        SQL.AppendLine("       GrupoUsuario.ModuloSistemaIncluir,")
        SQL.AppendLine("       GrupoUsuario.MonitoramentoAlterar,")
        SQL.AppendLine("       GrupoUsuario.MonitoramentoConsultar,")
        SQL.AppendLine("       GrupoUsuario.MonitoramentoExcluir,")
        SQL.AppendLine("       GrupoUsuario.MonitoramentoIncluir,")
        SQL.AppendLine("       GrupoUsuario.NmGrupoUsuario,")
        SQL.AppendLine("       GrupoUsuario.UsuarioClienteAlterar,")
        SQL.AppendLine("       GrupoUsuario.UsuarioClienteConsultar,")
        SQL.AppendLine("       GrupoUsuario.UsuarioClienteExcluir,")
        SQL.AppendLine("       GrupoUsuario.UsuarioClienteIncluir,")
        ' BINARY_CHECKSUM(*) folds every column of the row into one integer returned as
        ' No_CheckSum. It is the same expression _obterNoCheckSumSQLSelect returns for one key, so
        ' the two results can be compared.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   GrupoUsuario With (NoLock)")

        ' Where starts False and flips once the first clause is written, so the first active
        ' filter gets WHERE and any later one gets And. With IdGrupoUsuario 5 and a non-blank
        ' name, the text ends in WHERE ... IdGrupoUsuario=@IdGrupoUsuario And Upper(...) Like
        ' @NmGrupoUsuario. With 0 and a blank name, no WHERE is written and every group is
        ' returned.
        Dim Where As Boolean
        If IdGrupoUsuario <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoUsuario.IdGrupoUsuario=@IdGrupoUsuario")
        End If
        ' A name made only of spaces counts as blank after Trim and adds no filter.
        If NmGrupoUsuario.Trim <> "" Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' The column is upper-cased before Like and no wildcards are added here. The bound
            ' value must therefore be uppercase to match regardless of case, and must carry any %
            ' itself for a partial match.
            SQL.AppendLine("Upper(GrupoUsuario.NmGrupoUsuario) Like @NmGrupoUsuario")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Reads one group by key with the same columns and checksum as the search query.
    ''' IdGrupoUsuario is only read despite being ByRef, and passing 0 drops the WHERE and returns
    ''' the whole table.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef IdGrupoUsuario As Integer) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       GrupoUsuario.IdGrupoUsuario,")
        SQL.AppendLine("       GrupoUsuario.ClienteAlterar,")
        SQL.AppendLine("       GrupoUsuario.ClienteConsultar,")
        SQL.AppendLine("       GrupoUsuario.ClienteExcluir,")
        SQL.AppendLine("       GrupoUsuario.ClienteIncluir,")
        SQL.AppendLine("       GrupoUsuario.ComputadorAlterar,")
        SQL.AppendLine("       GrupoUsuario.ComputadorConsultar,")
        SQL.AppendLine("       GrupoUsuario.ComputadorExcluir,")
        SQL.AppendLine("       GrupoUsuario.ComputadorIncluir,")
        SQL.AppendLine("       GrupoUsuario.ConexaoAlterar,")
        SQL.AppendLine("       GrupoUsuario.ConexaoConsultar,")
        SQL.AppendLine("       GrupoUsuario.ConexaoExcluir,")
        SQL.AppendLine("       GrupoUsuario.ConexaoIncluir,")
        SQL.AppendLine("       GrupoUsuario.IcUsuarioAlterar,")
        SQL.AppendLine("       GrupoUsuario.IcUsuarioConsultar,")
        SQL.AppendLine("       GrupoUsuario.IcUsuarioExcluir,")
        SQL.AppendLine("       GrupoUsuario.IcUsuarioIncluir,")
        SQL.AppendLine("       GrupoUsuario.ModuloSistemaAlterar,")
        SQL.AppendLine("       GrupoUsuario.ModuloSistemaConsultar,")
        SQL.AppendLine("       GrupoUsuario.ModuloSistemaExcluir,")
        SQL.AppendLine("       GrupoUsuario.ModuloSistemaIncluir,")
        SQL.AppendLine("       GrupoUsuario.MonitoramentoAlterar,")
        SQL.AppendLine("       GrupoUsuario.MonitoramentoConsultar,")
        SQL.AppendLine("       GrupoUsuario.MonitoramentoExcluir,")
        SQL.AppendLine("       GrupoUsuario.MonitoramentoIncluir,")
        SQL.AppendLine("       GrupoUsuario.NmGrupoUsuario,")
        SQL.AppendLine("       GrupoUsuario.UsuarioClienteAlterar,")
        SQL.AppendLine("       GrupoUsuario.UsuarioClienteConsultar,")
        SQL.AppendLine("       GrupoUsuario.UsuarioClienteExcluir,")
        SQL.AppendLine("       GrupoUsuario.UsuarioClienteIncluir,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   GrupoUsuario With (NoLock)")

        Dim Where As Boolean
        If IdGrupoUsuario <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoUsuario.IdGrupoUsuario=@IdGrupoUsuario")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Uses the same filter as _obterSQLSelect but omits the No_CheckSum column, so the result
    ''' holds the row's columns alone. With a non-zero key, an empty result means no group has that
    ''' key.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef IdGrupoUsuario As Integer) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       GrupoUsuario.IdGrupoUsuario,")
        SQL.AppendLine("       GrupoUsuario.ClienteAlterar,")
        SQL.AppendLine("       GrupoUsuario.ClienteConsultar,")
        SQL.AppendLine("       GrupoUsuario.ClienteExcluir,")
        SQL.AppendLine("       GrupoUsuario.ClienteIncluir,")
        SQL.AppendLine("       GrupoUsuario.ComputadorAlterar,")
        SQL.AppendLine("       GrupoUsuario.ComputadorConsultar,")
        SQL.AppendLine("       GrupoUsuario.ComputadorExcluir,")
        SQL.AppendLine("       GrupoUsuario.ComputadorIncluir,")
        SQL.AppendLine("       GrupoUsuario.ConexaoAlterar,")
        SQL.AppendLine("       GrupoUsuario.ConexaoConsultar,")
        SQL.AppendLine("       GrupoUsuario.ConexaoExcluir,")
        SQL.AppendLine("       GrupoUsuario.ConexaoIncluir,")
        SQL.AppendLine("       GrupoUsuario.IcUsuarioAlterar,")
        SQL.AppendLine("       GrupoUsuario.IcUsuarioConsultar,")
        SQL.AppendLine("       GrupoUsuario.IcUsuarioExcluir,")
        SQL.AppendLine("       GrupoUsuario.IcUsuarioIncluir,")
        SQL.AppendLine("       GrupoUsuario.ModuloSistemaAlterar,")
        SQL.AppendLine("       GrupoUsuario.ModuloSistemaConsultar,")
        SQL.AppendLine("       GrupoUsuario.ModuloSistemaExcluir,")
        SQL.AppendLine("       GrupoUsuario.ModuloSistemaIncluir,")
        SQL.AppendLine("       GrupoUsuario.MonitoramentoAlterar,")
        SQL.AppendLine("       GrupoUsuario.MonitoramentoConsultar,")
        SQL.AppendLine("       GrupoUsuario.MonitoramentoExcluir,")
        SQL.AppendLine("       GrupoUsuario.MonitoramentoIncluir,")
        SQL.AppendLine("       GrupoUsuario.NmGrupoUsuario,")
        SQL.AppendLine("       GrupoUsuario.UsuarioClienteAlterar,")
        SQL.AppendLine("       GrupoUsuario.UsuarioClienteConsultar,")
        SQL.AppendLine("       GrupoUsuario.UsuarioClienteExcluir,")
        ' This last column has no trailing comma because no checksum column follows it here,
        ' unlike the other two full selects.
        SQL.AppendLine("       GrupoUsuario.UsuarioClienteIncluir")
        SQL.AppendLine("FROM   GrupoUsuario With (NoLock)")

        Dim Where As Boolean
        If IdGrupoUsuario <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoUsuario.IdGrupoUsuario=@IdGrupoUsuario")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum of the keyed row, a single-value read that matches the No_CheckSum
    ''' column of the fuller selects for the same row. With key 0 it returns one checksum per row in
    ''' the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdGrupoUsuario As Integer) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   GrupoUsuario With (NoLock)")

        Dim Where As Boolean
        If IdGrupoUsuario <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoUsuario.IdGrupoUsuario=@IdGrupoUsuario")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Inserts a full row including IdGrupoUsuario, so this statement does not generate the key and
    ''' the caller has to bind it, for example with the value _consultarSQLSelectIdentificador
    ''' returns. The column list and the VALUES list are matched by position, so a column added to
    ''' one must be added at the same place in the other.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("INSERT INTO GrupoUsuario")
        SQL.AppendLine("           (IdGrupoUsuario")
        SQL.AppendLine("           ,ClienteAlterar")
        SQL.AppendLine("           ,ClienteConsultar")
        SQL.AppendLine("           ,ClienteExcluir")
        SQL.AppendLine("           ,ClienteIncluir")
        SQL.AppendLine("           ,ComputadorAlterar")
        SQL.AppendLine("           ,ComputadorConsultar")
        SQL.AppendLine("           ,ComputadorExcluir")
        SQL.AppendLine("           ,ComputadorIncluir")
        SQL.AppendLine("           ,ConexaoAlterar")
        SQL.AppendLine("           ,ConexaoConsultar")
        SQL.AppendLine("           ,ConexaoExcluir")
        SQL.AppendLine("           ,ConexaoIncluir")
        SQL.AppendLine("           ,IcUsuarioAlterar")
        SQL.AppendLine("           ,IcUsuarioConsultar")
        SQL.AppendLine("           ,IcUsuarioExcluir")
        SQL.AppendLine("           ,IcUsuarioIncluir")
        SQL.AppendLine("           ,ModuloSistemaAlterar")
        SQL.AppendLine("           ,ModuloSistemaConsultar")
        SQL.AppendLine("           ,ModuloSistemaExcluir")
        SQL.AppendLine("           ,ModuloSistemaIncluir")
        SQL.AppendLine("           ,MonitoramentoAlterar")
        SQL.AppendLine("           ,MonitoramentoConsultar")
        SQL.AppendLine("           ,MonitoramentoExcluir")
        SQL.AppendLine("           ,MonitoramentoIncluir")
        SQL.AppendLine("           ,NmGrupoUsuario")
        SQL.AppendLine("           ,UsuarioClienteAlterar")
        SQL.AppendLine("           ,UsuarioClienteConsultar")
        SQL.AppendLine("           ,UsuarioClienteExcluir")
        SQL.AppendLine("           ,UsuarioClienteIncluir)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@IdGrupoUsuario")
        SQL.AppendLine("           ,@ClienteAlterar")
        SQL.AppendLine("           ,@ClienteConsultar")
        SQL.AppendLine("           ,@ClienteExcluir")
        SQL.AppendLine("           ,@ClienteIncluir")
        SQL.AppendLine("           ,@ComputadorAlterar")
        SQL.AppendLine("           ,@ComputadorConsultar")
        SQL.AppendLine("           ,@ComputadorExcluir")
        SQL.AppendLine("           ,@ComputadorIncluir")
        SQL.AppendLine("           ,@ConexaoAlterar")
        SQL.AppendLine("           ,@ConexaoConsultar")
        SQL.AppendLine("           ,@ConexaoExcluir")
        SQL.AppendLine("           ,@ConexaoIncluir")
        SQL.AppendLine("           ,@IcUsuarioAlterar")
        SQL.AppendLine("           ,@IcUsuarioConsultar")
        SQL.AppendLine("           ,@IcUsuarioExcluir")
        SQL.AppendLine("           ,@IcUsuarioIncluir")
        SQL.AppendLine("           ,@ModuloSistemaAlterar")
        SQL.AppendLine("           ,@ModuloSistemaConsultar")
        SQL.AppendLine("           ,@ModuloSistemaExcluir")
        SQL.AppendLine("           ,@ModuloSistemaIncluir")
        SQL.AppendLine("           ,@MonitoramentoAlterar")
        SQL.AppendLine("           ,@MonitoramentoConsultar")
        SQL.AppendLine("           ,@MonitoramentoExcluir")
        SQL.AppendLine("           ,@MonitoramentoIncluir")
        SQL.AppendLine("           ,@NmGrupoUsuario")
        SQL.AppendLine("           ,@UsuarioClienteAlterar")
        SQL.AppendLine("           ,@UsuarioClienteConsultar")
        SQL.AppendLine("           ,@UsuarioClienteExcluir")
        SQL.AppendLine("           ,@UsuarioClienteIncluir)")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Overwrites every non-key column of the rows whose IdGrupoUsuario equals the bound key, so
    ''' all parameters must be bound even for flags that did not change. The key itself is never
    ''' updated, and an unknown key simply updates no row.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update GrupoUsuario")
        SQL.AppendLine("SET    ClienteAlterar = @ClienteAlterar")
        SQL.AppendLine("      ,ClienteConsultar = @ClienteConsultar")
        SQL.AppendLine("      ,ClienteExcluir = @ClienteExcluir")
        SQL.AppendLine("      ,ClienteIncluir = @ClienteIncluir")
        SQL.AppendLine("      ,ComputadorAlterar = @ComputadorAlterar")
        SQL.AppendLine("      ,ComputadorConsultar = @ComputadorConsultar")
        SQL.AppendLine("      ,ComputadorExcluir = @ComputadorExcluir")
        SQL.AppendLine("      ,ComputadorIncluir = @ComputadorIncluir")
        SQL.AppendLine("      ,ConexaoAlterar = @ConexaoAlterar")
        SQL.AppendLine("      ,ConexaoConsultar = @ConexaoConsultar")
        SQL.AppendLine("      ,ConexaoExcluir = @ConexaoExcluir")
        SQL.AppendLine("      ,ConexaoIncluir = @ConexaoIncluir")
        SQL.AppendLine("      ,IcUsuarioAlterar = @IcUsuarioAlterar")
        SQL.AppendLine("      ,IcUsuarioConsultar = @IcUsuarioConsultar")
        SQL.AppendLine("      ,IcUsuarioExcluir = @IcUsuarioExcluir")
        SQL.AppendLine("      ,IcUsuarioIncluir = @IcUsuarioIncluir")
        SQL.AppendLine("      ,ModuloSistemaAlterar = @ModuloSistemaAlterar")
        SQL.AppendLine("      ,ModuloSistemaConsultar = @ModuloSistemaConsultar")
        SQL.AppendLine("      ,ModuloSistemaExcluir = @ModuloSistemaExcluir")
        SQL.AppendLine("      ,ModuloSistemaIncluir = @ModuloSistemaIncluir")
        SQL.AppendLine("      ,MonitoramentoAlterar = @MonitoramentoAlterar")
        SQL.AppendLine("      ,MonitoramentoConsultar = @MonitoramentoConsultar")
        SQL.AppendLine("      ,MonitoramentoExcluir = @MonitoramentoExcluir")
        SQL.AppendLine("      ,MonitoramentoIncluir = @MonitoramentoIncluir")
        SQL.AppendLine("      ,NmGrupoUsuario = @NmGrupoUsuario")
        SQL.AppendLine("      ,UsuarioClienteAlterar = @UsuarioClienteAlterar")
        SQL.AppendLine("      ,UsuarioClienteConsultar = @UsuarioClienteConsultar")
        SQL.AppendLine("      ,UsuarioClienteExcluir = @UsuarioClienteExcluir")
        SQL.AppendLine("      ,UsuarioClienteIncluir = @UsuarioClienteIncluir")
        SQL.AppendLine("WHERE  IdGrupoUsuario = @IdGrupoUsuario")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' The WHERE here is fixed rather than conditional, so binding 0 targets only rows keyed 0
    ''' instead of the whole table as a zero key does in the selects.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   GrupoUsuario")
        SQL.AppendLine("WHERE  IdGrupoUsuario = @IdGrupoUsuario")

        Return SQL.ToString
    End Function

End Class
