' Builds SQL Server command text for the Cidade table as plain strings, and leaves every value to
' named parameters that the caller binds. The key query computes the next Cd_Cidade. The select
' builders add a WHERE only for the filters given, and insert, update and delete address one row
' by Cd_Cidade. No state is kept, so calls can come in any order. The parameter names differ: the
' filter queries use @CdCidade, while the checksum, insert, update and delete texts use
' @Cd_Cidade.
Imports System.Text

Friend Class CidadeDALSQL

#Region " Métodos Internos "

    ''' <summary>
    ''' Returns one row holding the next Cd_Cidade, which is the current maximum plus one. On an
    ''' empty table Max gives NULL and IsNull turns it into 0, so the result is 1. With a maximum of
    ''' 41 it returns 42.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sSQL As New StringBuilder

        sSQL.AppendLine("Select IsNull(Max(Cd_Cidade),0) + 1 ")
        sSQL.AppendLine("From   Cidade")

        Return sSQL.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional CdCidade As Integer = 0,
                                               Optional NmCidade As String = "") As String
        Dim sSQL As New StringBuilder
        ' Starts False and records whether WHERE has already been written, so that any later
        ' condition is joined with And instead.
        Dim bPossuiParam As Boolean

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       Cidade.Cd_Cidade,")
        sSQL.AppendLine("       Cidade.Nm_Cidade,")
        sSQL.AppendLine("       Cidade.Cd_UF,")
        sSQL.AppendLine("       Cidade.Cd_CidadeIBGE,")
        sSQL.AppendLine("       Cidade.Cd_EpInicial,")
        sSQL.AppendLine("       Cidade.Cd_EpFinal,")
        sSQL.AppendLine("       Cidade.Ic_Sincronizado,")
        sSQL.AppendLine("       Cidade.No_Atualizacao,")
        sSQL.AppendLine("       Cidade.No_BDFezAtualizacao,")
        ' BINARY_CHECKSUM(*) folds every column of the row into one integer, so the value changes
        ' for most edits to the row, though different data can produce the same number.
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' NoLock reads without taking shared locks, so rows from transactions that are not yet
        ' committed can be returned.
        sSQL.AppendLine("FROM   Cidade With (NoLock)")

        ' Verificar Cd_Cidade
        If CdCidade <> Nothing Then
            If Not bPossuiParam Then
                sSQL.AppendLine("WHERE    ")
                bPossuiParam = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("Cidade.Cd_Cidade=@CdCidade")
        End If

        ' Verificar Nm_Cidade
        If NmCidade.Trim <> "" Then
            If Not bPossuiParam Then
                sSQL.AppendLine("WHERE    ")
                bPossuiParam = True
            Else
                sSQL.AppendLine("         And ")
            End If
            ' Only the column is upper-cased, so the match ignores case only when @NmCidade is
            ' already in upper case. Without wildcards in the value, Like matches the whole name
            ' exactly.
            sSQL.AppendLine("Upper(Cidade.Nm_Cidade) Like @NmCidade")
        End If

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Uses the same column list as the list query, filtered only by key. An IdCidade of 0 drops
    ''' the WHERE, and the text then returns the whole table. The ByRef argument is only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef IdCidade As Int32) As String
        Dim sSQL As New StringBuilder
        Dim bPossuiParam As Boolean

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       Cidade.Cd_Cidade,")
        sSQL.AppendLine("       Cidade.Nm_Cidade,")
        sSQL.AppendLine("       Cidade.Cd_UF,")
        sSQL.AppendLine("       Cidade.Cd_CidadeIBGE,")
        sSQL.AppendLine("       Cidade.Cd_EpInicial,")
        sSQL.AppendLine("       Cidade.Cd_EpFinal,")
        sSQL.AppendLine("       Cidade.Ic_Sincronizado,")
        sSQL.AppendLine("       Cidade.No_Atualizacao,")
        sSQL.AppendLine("       Cidade.No_BDFezAtualizacao,")
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   Cidade With (NoLock)")

        ' Verificar IdCidade
        If IdCidade <> Nothing Then
            If Not bPossuiParam Then
                sSQL.AppendLine("WHERE    ")
                bPossuiParam = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("Cidade.Cd_Cidade=@CdCidade")
        End If

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Selects the stored columns by key, leaving out Ic_Sincronizado, No_Atualizacao,
    ''' No_BDFezAtualizacao and the checksum. It keeps the same rule that 0 means no filter.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef IdCidade As Int32) As String
        Dim sSQL As New StringBuilder
        Dim bPossuiParam As Boolean

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       Cidade.Cd_Cidade,")
        sSQL.AppendLine("       Cidade.Nm_Cidade,")
        sSQL.AppendLine("       Cidade.Cd_UF,")
        sSQL.AppendLine("       Cidade.Cd_CidadeIBGE,")
        sSQL.AppendLine("       Cidade.Cd_EpInicial,")
        sSQL.AppendLine("       Cidade.Cd_EpFinal")
        sSQL.AppendLine("FROM   Cidade With (NoLock)")

        ' Verificar IdCidade
        If IdCidade <> Nothing Then
            If Not bPossuiParam Then
                sSQL.AppendLine("WHERE    ")
                bPossuiParam = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("Cidade.Cd_Cidade=@CdCidade")
        End If

        Return sSQL.ToString

    End Function

    Friend Shared Function _obterNoChekSumSQLSelect(ByRef IdCidade As Int32) As String
        Dim sSQL As New StringBuilder
        Dim bPossuiParam As Boolean

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   Cidade With (NoLock)")

        ' Verificar Cd_Cidade
        If IdCidade <> Nothing Then
            If Not bPossuiParam Then
                sSQL.AppendLine("WHERE    ")
                bPossuiParam = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("Cidade.Cd_Cidade=@Cd_Cidade")
        End If

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Inserts one row with an explicit Cd_Cidade, and all six parameters must be bound.
    ''' Ic_Sincronizado, No_Atualizacao and No_BDFezAtualizacao are not listed, so the table itself
    ''' decides their values.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sSQL As New StringBuilder

        sSQL.AppendLine("INSERT INTO Cidade")
        sSQL.AppendLine("           (Cd_Cidade")
        sSQL.AppendLine("           ,Nm_Cidade")
        sSQL.AppendLine("           ,Cd_UF")
        sSQL.AppendLine("           ,Cd_CidadeIBGE")
        sSQL.AppendLine("           ,Cd_EpInicial")
        sSQL.AppendLine("           ,Cd_EpFinal)")
        sSQL.AppendLine("VALUES")
        sSQL.AppendLine("           (@Cd_Cidade")
        sSQL.AppendLine("           ,@Nm_Cidade")
        sSQL.AppendLine("           ,@Cd_UF")
        sSQL.AppendLine("           ,@Cd_CidadeIBGE")
        sSQL.AppendLine("           ,@Cd_EpInicial")
        sSQL.AppendLine("           ,@Cd_EpFinal)")

        Return sSQL.ToString

    End Function

    Friend Shared Function _consultarSQLUpdate() As String
        Dim sSQL As New StringBuilder

        sSQL.AppendLine("Update Cidade")
        sSQL.AppendLine("SET    Nm_Cidade = @Nm_Cidade")
        sSQL.AppendLine("      ,Cd_UF = @Cd_UF")
        sSQL.AppendLine("      ,Cd_CidadeIBGE = @Cd_CidadeIBGE")
        sSQL.AppendLine("      ,Cd_EpInicial = @Cd_EpInicial")
        sSQL.AppendLine("      ,Cd_EpFinal = @Cd_EpFinal")
        sSQL.AppendLine("WHERE  Cd_Cidade = @Cd_Cidade")

        Return sSQL.ToString

    End Function

    Friend Shared Function _consultarSQLDelete() As String
        Dim sSQL As New StringBuilder

        sSQL.AppendLine("DELETE ")
        sSQL.AppendLine("FROM   Cidade")
        sSQL.AppendLine("WHERE  Cd_Cidade = @Cd_Cidade")

        Return sSQL.ToString

    End Function

#End Region

End Class
