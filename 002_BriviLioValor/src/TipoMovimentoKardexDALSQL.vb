' Builds SQL Server statement strings for the TipoMovimentoKardex table. Unlike the insert texts
' in the other files, this one takes a key that the database generates: the identifier text
' reserves a number from SequenciadorGeral, and the caller then binds that number as
' @Cd_TipoMovimentoKardex in the insert. The read texts take the key with 0 meaning no filter,
' while update and delete address one row by key.
Option Explicit On
Option Strict On
Friend Class TipoMovimentoKardexDALSQL
#Region "Variavel"
#End Region

#Region "Construtor"
#End Region

#Region "Metodos"

    ''' <summary>
    ''' Reads the current sequence for Cd_TipoMovimentoKardex and increments it inside one
    ''' transaction. UPDLOCK with HOLDLOCK keeps the row locked until COMMIT, so two callers cannot
    ''' read the same number before it is incremented. The value returned is the one from before the
    ''' increment.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim CSQL As New System.Text.StringBuilder
        CSQL.AppendLine("BEGIN TRAN")
        ' The id is the sequence digits followed by No_BD padded to two digits: sequence 57 with
        ' No_BD 3 gives "57"+"0"+"3", so 5703, and a No_BD of 12 needs no padding, giving 5712.
        ' Convert to integer overflows once the result passes 2147483647, from around sequence
        ' 21474837. A No_BD of three or more digits gives Replicate a negative count, which
        ' returns NULL.
        CSQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) +  Replicate('0',2 - Len(Convert(Varchar,Parametro.No_BD))) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' Parametro is joined with no condition, so its No_BD is paired with the sequence row;
        ' several Parametro rows would yield one id per row.
        CSQL.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
        CSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_TipoMovimentoKardex'")
        CSQL.AppendLine("UPDATE SequenciadorGeral ")
        CSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        CSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_TipoMovimentoKardex'")
        CSQL.AppendLine("COMMIT TRAN")
        Return CSQL.ToString
    End Function
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdTipoMovimentoKardex As Integer = Nothing) As String
        Dim CSQL As New System.Text.StringBuilder
        Dim ClausulaWhere As Boolean

        CSQL.AppendLine("SELECT ")
        CSQL.AppendLine("       TipoMovimentoKardex.Cd_TipoMovimentoKardex,")
        CSQL.AppendLine("       TipoMovimentoKardex.Ds_TipoMovimentoKardex,")
        CSQL.AppendLine("       TipoMovimentoKardex.Ic_Sincronizado,")
        CSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        CSQL.AppendLine("FROM   TipoMovimentoKardex")


        'Verifica se está pesquisando por Cd_TipoMovimentoKardex, somente captura os selecionados.
        If CdTipoMovimentoKardex <> Nothing Then
            If Not ClausulaWhere Then
                CSQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                CSQL.AppendLine("         And ")
            End If
            CSQL.AppendLine("TipoMovimentoKardex.Cd_TipoMovimentoKardex=@CdTipoMovimentoKardex")
        End If

        Return CSQL.ToString
    End Function
    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect but takes the code as a required argument; 0
    ''' still returns the whole table.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdTipoMovimentoKardex As Integer) As String
        Dim CSQL As New System.Text.StringBuilder
        Dim ClausulaWhere As Boolean

        CSQL.AppendLine("SELECT ")
        CSQL.AppendLine("       TipoMovimentoKardex.Cd_TipoMovimentoKardex,")
        CSQL.AppendLine("       TipoMovimentoKardex.Ds_TipoMovimentoKardex,")
        CSQL.AppendLine("       TipoMovimentoKardex.Ic_Sincronizado,")
        CSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        CSQL.AppendLine("FROM   TipoMovimentoKardex")


        'Verifica se está pesquisando por Cd_TipoMovimentoKardex, somente captura os selecionados.
        If CdTipoMovimentoKardex <> Nothing Then
            If Not ClausulaWhere Then
                CSQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                CSQL.AppendLine("         And ")
            End If
            CSQL.AppendLine("TipoMovimentoKardex.Cd_TipoMovimentoKardex=@CdTipoMovimentoKardex")
        End If

        Return CSQL.ToString
    End Function
    ''' <summary>
    ''' Drops the BINARY_CHECKSUM column and returns only the plain columns, enough to check whether
    ''' the key exists.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdTipoMovimentoKardex As Integer) As String
        Dim CSQL As New System.Text.StringBuilder
        Dim ClausulaWhere As Boolean

        CSQL.AppendLine("SELECT ")
        CSQL.AppendLine("       TipoMovimentoKardex.Cd_TipoMovimentoKardex,")
        CSQL.AppendLine("       TipoMovimentoKardex.Ds_TipoMovimentoKardex,")
        CSQL.AppendLine("       TipoMovimentoKardex.Ic_Sincronizado")
        CSQL.AppendLine("FROM   TipoMovimentoKardex")


        'Verifica se está pesquisando por Cd_TipoMovimentoKardex, somente captura os selecionados.
        If CdTipoMovimentoKardex <> Nothing Then
            If Not ClausulaWhere Then
                CSQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                CSQL.AppendLine("         And ")
            End If
            CSQL.AppendLine("TipoMovimentoKardex.Cd_TipoMovimentoKardex=@CdTipoMovimentoKardex")
        End If

        Return CSQL.ToString
    End Function
    ''' <summary>
    ''' Returns only the whole-row checksum, which matches the No_CheckSum the select texts return
    ''' for the same unchanged row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdTipoMovimentoKardex As Integer) As String
        Dim CSQL As New System.Text.StringBuilder
        Dim ClausulaWhere As Boolean

        CSQL.AppendLine("SELECT ")
        CSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        CSQL.AppendLine("FROM   TipoMovimentoKardex")

        'Verifica se está pesquisando por Cd_TipoMovimentoKardex, somente captura os selecionados.
        If CdTipoMovimentoKardex <> Nothing Then
            If Not ClausulaWhere Then
                CSQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                CSQL.AppendLine("         And ")
            End If
            CSQL.AppendLine("TipoMovimentoKardex.Cd_TipoMovimentoKardex=@CdTipoMovimentoKardex")
        End If

        Return CSQL.ToString
    End Function
    Friend Shared Function _consultarSQLInsert() As String
        Dim CSQL As New System.Text.StringBuilder

        CSQL.AppendLine("INSERT INTO TipoMovimentoKardex")
        CSQL.AppendLine("           (Cd_TipoMovimentoKardex")
        CSQL.AppendLine("           ,Ds_TipoMovimentoKardex")
        CSQL.AppendLine("           ,Ic_Sincronizado)")
        CSQL.AppendLine("VALUES")
        CSQL.AppendLine("           (@Cd_TipoMovimentoKardex")
        CSQL.AppendLine("           ,@Ds_TipoMovimentoKardex")
        CSQL.AppendLine("           ,@Ic_Sincronizado)")
        Return CSQL.ToString

    End Function
    ''' <summary>
    ''' Only the description and Ic_Sincronizado change; the key stays fixed, and an unknown key
    ''' updates nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim CSQL As New System.Text.StringBuilder
        CSQL.AppendLine("Update TipoMovimentoKardex")
        CSQL.AppendLine("SET    Ds_TipoMovimentoKardex = @Ds_TipoMovimentoKardex")
        CSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        CSQL.AppendLine("WHERE  Cd_TipoMovimentoKardex = @Cd_TipoMovimentoKardex")

        Return CSQL.ToString
    End Function
    ''' <summary>
    ''' Deleting a row does not return its number to SequenciadorGeral, so the identifier statement
    ''' never hands out a deleted code again.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim CSQL As New System.Text.StringBuilder
        CSQL.AppendLine("DELETE ")
        CSQL.AppendLine("FROM   TipoMovimentoKardex")
        CSQL.AppendLine("WHERE  Cd_TipoMovimentoKardex = @Cd_TipoMovimentoKardex")
        Return CSQL.ToString
    End Function

#End Region
End Class
