' Builds the SQL text for TipoAjusteEDI, whose rows are matched by the pair IdAdministradoraCartao
' and IdTipoAjusteEDI. The selects treat each half of the pair as its own optional filter. A
' caller can therefore fetch one row, every row for one IdAdministradoraCartao, or the whole
' table. Update and delete always match on both columns, and all values travel as named parameters
' the caller binds.
Imports System.Text
Friend Class TipoAjusteEDIDALSQL
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim slSQL As New StringBuilder
        Return slSQL.ToString
    End Function
    Friend Shared Function _consultarSQLSelect(Optional ByVal IdAdministradoraCartao As Int32 = 0, Optional ByVal IdTipoAjusteEDI As Int32 = 0) As String
        Dim icTem As Boolean
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("SELECT ")
        slSQL.AppendLine("       TipoAjusteEDI.DsTipoAjusteEDI,")
        slSQL.AppendLine("       TipoAjusteEDI.IdAdministradoraCartao,")
        slSQL.AppendLine("       TipoAjusteEDI.IdTipoAjusteEDI,")
        slSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        slSQL.AppendLine("FROM   TipoAjusteEDI With (NoLock)")
        If IdAdministradoraCartao <> 0 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("TipoAjusteEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
        End If
        If IdTipoAjusteEDI <> 0 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("TipoAjusteEDI.IdTipoAjusteEDI=@IdTipoAjusteEDI")
        End If
        Return slSQL.ToString
    End Function
    ''' <summary>
    ''' Returns one row only when both ids are set. With one id at zero it can yield several rows,
    ''' and with both at zero it yields the whole table. The ByRef arguments are only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef IdAdministradoraCartao As Int32, ByRef IdTipoAjusteEDI As Int32) As String
        Dim icTem As Boolean
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("SELECT ")
        slSQL.AppendLine("       TipoAjusteEDI.DsTipoAjusteEDI,")
        slSQL.AppendLine("       TipoAjusteEDI.IdAdministradoraCartao,")
        slSQL.AppendLine("       TipoAjusteEDI.IdTipoAjusteEDI,")
        slSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        slSQL.AppendLine("FROM   TipoAjusteEDI With (NoLock)")
        If IdAdministradoraCartao <> 0 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("TipoAjusteEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
        End If
        If IdTipoAjusteEDI <> 0 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("TipoAjusteEDI.IdTipoAjusteEDI=@IdTipoAjusteEDI")
        End If
        Return slSQL.ToString
    End Function
    ''' <summary>
    ''' Uses the same filters as _obterSQLSelect but without the checksum column, so any returned
    ''' row shows the pair is present.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef IdAdministradoraCartao As Int32, ByRef IdTipoAjusteEDI As Int32) As String
        Dim icTem As Boolean
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("SELECT ")
        slSQL.AppendLine("       TipoAjusteEDI.DsTipoAjusteEDI,")
        slSQL.AppendLine("       TipoAjusteEDI.IdAdministradoraCartao,")
        slSQL.AppendLine("       TipoAjusteEDI.IdTipoAjusteEDI")
        slSQL.AppendLine("FROM   TipoAjusteEDI With (NoLock)")
        If IdAdministradoraCartao <> 0 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("TipoAjusteEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
        End If
        If IdTipoAjusteEDI <> 0 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("TipoAjusteEDI.IdTipoAjusteEDI=@IdTipoAjusteEDI")
        End If
        Return slSQL.ToString
    End Function
    ''' <summary>
    ''' Uses the same table and filters as _obterSQLSelect, so the value can be compared with the
    ''' checksum read earlier. If an id is zero, it returns one checksum per matching row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdAdministradoraCartao As Int32, ByRef IdTipoAjusteEDI As Int32) As String
        Dim icTem As Boolean
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("SELECT ")
        slSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        slSQL.AppendLine("FROM   TipoAjusteEDI With (NoLock)")
        If IdAdministradoraCartao <> 0 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("TipoAjusteEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
        End If
        If IdTipoAjusteEDI <> 0 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("TipoAjusteEDI.IdTipoAjusteEDI=@IdTipoAjusteEDI")
        End If
        Return slSQL.ToString
    End Function
    ''' <summary>
    ''' Both id columns come from the caller through parameters, alongside the description.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("INSERT INTO TipoAjusteEDI")
        slSQL.AppendLine("           (DsTipoAjusteEDI")
        slSQL.AppendLine("           ,IdAdministradoraCartao")
        slSQL.AppendLine("           ,IdTipoAjusteEDI)")
        slSQL.AppendLine("VALUES")
        slSQL.AppendLine("           (@DsTipoAjusteEDI")
        slSQL.AppendLine("           ,@IdAdministradoraCartao")
        slSQL.AppendLine("           ,@IdTipoAjusteEDI)")
        Return slSQL.ToString
    End Function
    ''' <summary>
    ''' Only the description changes. Both id columns must be bound, and a pair that matches nothing
    ''' updates zero rows without an error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("Update TipoAjusteEDI")
        slSQL.AppendLine("SET    DsTipoAjusteEDI = @DsTipoAjusteEDI")
        slSQL.AppendLine("WHERE  IdAdministradoraCartao = @IdAdministradoraCartao")
        slSQL.AppendLine("       And IdTipoAjusteEDI = @IdTipoAjusteEDI")
        Return slSQL.ToString
    End Function
    ''' <summary>
    ''' Removes only rows whose two columns both equal the bound values, so one id alone can never
    ''' widen the delete to a whole administrator.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("DELETE ")
        slSQL.AppendLine("FROM   TipoAjusteEDI")
        slSQL.AppendLine("WHERE  IdAdministradoraCartao = @IdAdministradoraCartao")
        slSQL.AppendLine("       And IdTipoAjusteEDI = @IdTipoAjusteEDI")
        Return slSQL.ToString
    End Function
End Class
