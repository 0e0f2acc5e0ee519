' Builds SQL Server command texts for the FonteIncidenciaImposto table, where each row is
' identified by Cd_FonteIncidenciaImposto alone, and returns them as strings for the caller to run
' with its own parameters. Select builders add a WHERE or And line for each filter that is
' non-zero or, for the name, non-blank after trimming. Filters use placeholders such as
' @CdFonteIncidenciaImposto, while insert, update and delete use underscore names such as
' @Cd_FonteIncidenciaImposto.
Option Compare Binary

Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Text

Friend Class FonteIncidenciaImpostoDALSQL

#Region "SQL Select Identificador"

  Friend Shared Function _consultarSQLSelectIdentificador() As String

    Dim consultaSQL As New StringBuilder

    Return consultaSQL.ToString()

  End Function

#End Region

#Region "SQL Select"

  ''' <summary>
  ''' Search text. Each non-zero code or priority adds an equality condition and a non-blank name
  ''' adds a LIKE condition, all joined by And. With every argument at its default, all rows are
  ''' returned.
  ''' </summary>
  Friend Shared Function _consultarSQLSelect(Optional CdFonteIncidenciaImposto As Integer = 0,
                                             Optional NmFonteIncidenciaImposto As String = "",
                                             Optional NoPrioridade As Integer = 0) As String

    Dim consultaSQL As New StringBuilder

    consultaSQL.AppendLine("SELECT ")
    consultaSQL.AppendLine("       FonteIncidenciaImposto.Cd_FonteIncidenciaImposto,")
    consultaSQL.AppendLine("       FonteIncidenciaImposto.Nm_FonteIncidenciaImposto,")
    consultaSQL.AppendLine("       FonteIncidenciaImposto.No_Prioridade,")
    ' BINARY_CHECKSUM(*) over this single table gives a value that changes when any column of the
    ' row changes.
    consultaSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    consultaSQL.AppendLine("FROM   FonteIncidenciaImposto")

    Dim blnWhere As Boolean

    If CdFonteIncidenciaImposto <> 0 Then

      If blnWhere = False Then
        consultaSQL.AppendLine("WHERE    ")

        blnWhere = True

      Else
        consultaSQL.AppendLine("         And ")

      End If

      consultaSQL.AppendLine("FonteIncidenciaImposto.Cd_FonteIncidenciaImposto=@CdFonteIncidenciaImposto")

    End If

    ' Trim() means a whitespace-only name adds no filter. A Nothing name, however, throws here,
    ' because Trim is called on it before any comparison.
    If NmFonteIncidenciaImposto.Trim() <> "" Then

      If blnWhere = False Then
        consultaSQL.AppendLine("WHERE    ")

        blnWhere = True

      Else
        consultaSQL.AppendLine("         And ")

      End If

      ' The stored name is upper-cased before the LIKE, but the pattern is used as the caller
      ' passes it, including any wildcards it needs.
      consultaSQL.AppendLine("Upper(FonteIncidenciaImposto.Nm_FonteIncidenciaImposto) Like @NmFonteIncidenciaImposto")

    End If

    If NoPrioridade <> 0 Then

      If blnWhere = False Then
        consultaSQL.AppendLine("WHERE    ")

        blnWhere = True

      Else
        consultaSQL.AppendLine("         And ")

      End If

      consultaSQL.AppendLine("FonteIncidenciaImposto.No_Prioridade=@NoPrioridade")

    End If

    Return consultaSQL.ToString

  End Function

  ''' <summary>
  ''' Lookup by code. A zero code adds no WHERE, so the text then returns every row. The ByRef
  ''' argument is only read.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdFonteIncidenciaImposto As Integer) As String

    Dim consultaSQL As New StringBuilder

    consultaSQL.AppendLine("SELECT ")
    consultaSQL.AppendLine("       FonteIncidenciaImposto.Cd_FonteIncidenciaImposto,")
    consultaSQL.AppendLine("       FonteIncidenciaImposto.Nm_FonteIncidenciaImposto,")
    consultaSQL.AppendLine("       FonteIncidenciaImposto.No_Prioridade,")
    consultaSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    consultaSQL.AppendLine("FROM   FonteIncidenciaImposto")

    Dim blnWhere As Boolean

    If CdFonteIncidenciaImposto <> 0 Then

      If blnWhere = False Then
        consultaSQL.AppendLine("WHERE    ")

        blnWhere = True

      Else
        consultaSQL.AppendLine("         And ")

      End If

      consultaSQL.AppendLine("FonteIncidenciaImposto.Cd_FonteIncidenciaImposto=@CdFonteIncidenciaImposto")

    End If

    Return consultaSQL.ToString

  End Function

  ''' <summary>
  ''' Same filter as _obterSQLSelect, but without the checksum column, so it returns the row's data
  ''' columns only.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef CdFonteIncidenciaImposto As Integer) As String

    Dim consultaSQL As New StringBuilder

    consultaSQL.AppendLine("SELECT ")
    consultaSQL.AppendLine("       FonteIncidenciaImposto.Cd_FonteIncidenciaImposto,")
    consultaSQL.AppendLine("       FonteIncidenciaImposto.Nm_FonteIncidenciaImposto,")
    consultaSQL.AppendLine("       FonteIncidenciaImposto.No_Prioridade")
    consultaSQL.AppendLine("FROM   FonteIncidenciaImposto")

    Dim blnWhere As Boolean

    If CdFonteIncidenciaImposto <> 0 Then

      If blnWhere = False Then
        consultaSQL.AppendLine("WHERE    ")

        blnWhere = True

      Else
        consultaSQL.AppendLine("         And ")

      End If

      consultaSQL.AppendLine("FonteIncidenciaImposto.Cd_FonteIncidenciaImposto=@CdFonteIncidenciaImposto")

    End If

    Return consultaSQL.ToString

  End Function

  ''' <summary>
  ''' Returns only BINARY_CHECKSUM(*) from the same single table, so for a given code it matches the
  ''' No_CheckSum column returned by _obterSQLSelect.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdFonteIncidenciaImposto As Integer) As String

    Dim consultaSQL As New StringBuilder

    consultaSQL.AppendLine("SELECT ")
    consultaSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    consultaSQL.AppendLine("FROM   FonteIncidenciaImposto")

    Dim blnWhere As Boolean

    If CdFonteIncidenciaImposto <> 0 Then

      If blnWhere = False Then
        consultaSQL.AppendLine("WHERE    ")

        blnWhere = True

      Else
        consultaSQL.AppendLine("         And ")

      End If

      consultaSQL.AppendLine("FonteIncidenciaImposto.Cd_FonteIncidenciaImposto=@CdFonteIncidenciaImposto")

    End If

    Return consultaSQL.ToString

  End Function

#End Region

#Region "SQL Select Insert"

  Friend Shared Function _consultarSQLInsert() As String

    Dim consultaSQL As New StringBuilder

    consultaSQL.AppendLine("INSERT INTO FonteIncidenciaImposto")
    consultaSQL.AppendLine("           (Cd_FonteIncidenciaImposto")
    consultaSQL.AppendLine("           ,Nm_FonteIncidenciaImposto")
    consultaSQL.AppendLine("           ,No_Prioridade)")
    consultaSQL.AppendLine("VALUES")
    consultaSQL.AppendLine("           (@Cd_FonteIncidenciaImposto")
    consultaSQL.AppendLine("           ,@Nm_FonteIncidenciaImposto")
    consultaSQL.AppendLine("           ,@No_Prioridade)")

    Return consultaSQL.ToString

  End Function

#End Region

#Region "SQL Select Update"

  ''' <summary>
  ''' Updates the name and priority of the row matching the code. The code itself is never changed.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String

    Dim consultaSQL As New StringBuilder

    consultaSQL.AppendLine("Update FonteIncidenciaImposto")
    consultaSQL.AppendLine("SET    Nm_FonteIncidenciaImposto = @Nm_FonteIncidenciaImposto")
    consultaSQL.AppendLine("      ,No_Prioridade = @No_Prioridade")
    consultaSQL.AppendLine("WHERE  Cd_FonteIncidenciaImposto = @Cd_FonteIncidenciaImposto")

    Return consultaSQL.ToString

  End Function

#End Region

#Region "SQL Select Delete"

  Friend Shared Function _consultarSQLDelete() As String

    Dim consultaSQL As New StringBuilder

    consultaSQL.AppendLine("DELETE ")
    consultaSQL.AppendLine("FROM   FonteIncidenciaImposto")
    consultaSQL.AppendLine("WHERE  Cd_FonteIncidenciaImposto = @Cd_FonteIncidenciaImposto")

    Return consultaSQL.ToString

  End Function

#End Region

End Class
