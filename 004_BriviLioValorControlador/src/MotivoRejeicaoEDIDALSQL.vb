' Builds SQL Server command texts for the MotivoRejeicaoEDI table as plain strings, with one
' shared function per statement and no state kept between calls. Each text names its values as
' @-parameters, so the command that runs it needs a parameter for every placeholder present. The
' select texts add BINARY_CHECKSUM(*) as No_CheckSum, and _obterNoCheckSumSQLSelect reads that
' value alone from the same table.
Imports System.Text

Friend Class MotivoRejeicaoEDIDALSQL

#Region " Instrução SQL SELECT "

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New StringBuilder

        Return SQL.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal DsMotivoRejeicao As String = "",
                                               Optional ByVal IdMotivoRejeicao As Int32 = 0
                                               ) As String
        Dim SQL As New StringBuilder
        Dim boWhere As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       MotivoRejeicaoEDI.DsMotivoRejeicao,")
        SQL.AppendLine("       MotivoRejeicaoEDI.IdMotivoRejeicao,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' The NoLock hint reads without taking shared locks, so rows from uncommitted transactions
        ' can appear.
        SQL.AppendLine("FROM   MotivoRejeicaoEDI With (NoLock)")
        ' Trim is called on the argument, so it must not be Nothing, and a value of only spaces
        ' counts as no filter. The column is upper-cased but no wildcard or upper-casing is
        ' applied to the argument here, so the value bound to @DsMotivoRejeicao must carry them.
        If DsMotivoRejeicao.Trim <> "" Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(MotivoRejeicaoEDI.DsMotivoRejeicao) Like @DsMotivoRejeicao")
        End If
        If IdMotivoRejeicao <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("MotivoRejeicaoEDI.IdMotivoRejeicao=@IdMotivoRejeicao")
        End If

        Return SQL.ToString

    End Function

    Friend Shared Function _obterSQLSelect() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       MotivoRejeicaoEDI.DsMotivoRejeicao,")
        SQL.AppendLine("       MotivoRejeicaoEDI.IdMotivoRejeicao,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   MotivoRejeicaoEDI With (NoLock)")

        Return SQL.ToString

    End Function

    Friend Shared Function _existeSQLSelect() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       MotivoRejeicaoEDI.DsMotivoRejeicao,")
        SQL.AppendLine("       MotivoRejeicaoEDI.IdMotivoRejeicao")
        SQL.AppendLine("FROM   MotivoRejeicaoEDI With (NoLock)")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' With no WHERE clause it yields one checksum per row of the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   MotivoRejeicaoEDI With (NoLock)")

        Return SQL.ToString

    End Function

#End Region

#Region " Instrução SQL INSERT "

    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("INSERT INTO MotivoRejeicaoEDI")
        SQL.AppendLine("           (DsMotivoRejeicao")
        SQL.AppendLine("           ,IdMotivoRejeicao)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@DsMotivoRejeicao")
        SQL.AppendLine("           ,@IdMotivoRejeicao)")

        Return SQL.ToString

    End Function

#End Region

#Region " Instrução SQL UPDATE "

    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("Update MotivoRejeicaoEDI")
        SQL.AppendLine("SET    DsMotivoRejeicao = @DsMotivoRejeicao")
        SQL.AppendLine("      ,IdMotivoRejeicao = @IdMotivoRejeicao")

        Return SQL.ToString

    End Function

#End Region

#Region " Instrução SQL DELETE "

    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   MotivoRejeicaoEDI")

        Return SQL.ToString

    End Function

#End Region


End Class
