Friend Class ConciliacaoOFXDALSQL

#Region "Consultar"

#Region "SELECT"

    ''' <summary>
    ''' Reads and advances the Cd_ConciliacaoOFX counter in one transaction. UPDLOCK with HOLDLOCK
    ''' keeps the counter row locked from the read until COMMIT, so two concurrent callers can't
    ''' read the same value. The value returned is the one before the increment.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("BEGIN TRANSACTION")
        ' The key is the counter's digits followed by the digits of Parametro.No_BD: counter 42
        ' and No_BD 3 give '423', which converts to 423. The conversion fails once the joined
        ' digits pass the Integer range, as with counter 300000000 and No_BD 1. The comma join
        ' returns one row per Parametro row.
        sql.AppendLine("SELECT Convert(Integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar, Parametro.No_BD)) As No_Sequencial")
        sql.AppendLine("FROM SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro")
        sql.AppendLine("WHERE Nm_Atributo = 'Cd_ConciliacaoOFX'")
        sql.AppendLine("")
        sql.AppendLine("UPDATE SequenciadorGeral")
        sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_ConciliacaoOFX'")
        sql.AppendLine("COMMIT TRANSACTION")

        Return sql.ToString

    End Function


    Friend Shared Function _consultarSQLSelect(Optional CdConciliacaoOFX As Int32 = 0, Optional CdPessoaUsuaria As Int32 = 0, Optional CdUsuario As Int32 = 0) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ConciliacaoOFX.Cd_ConciliacaoOFX,")
        sql.AppendLine("       ConciliacaoOFX.Cd_PessoaUsuaria,")
        sql.AppendLine("       ConciliacaoOFX.Cd_Usuario,")
        sql.AppendLine("       ConciliacaoOFX.Dt_Atualizacao,")
        ' Computed over ConciliacaoOFX's own columns only, since no table is joined.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        sql.AppendLine("FROM   ConciliacaoOFX")

        Dim Where As Boolean = Nothing

        If CdConciliacaoOFX <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ConciliacaoOFX.Cd_ConciliacaoOFX=@CdConciliacaoOFX")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ConciliacaoOFX.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdUsuario <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ConciliacaoOFX.Cd_Usuario=@CdUsuario")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' A keyed lookup by id and owner. The ByRef arguments are only read, and a 0 still drops its
    ''' filter, so passing 0 for both returns every row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdConciliacaoOFX As Int32, ByRef CdPessoaUsuaria As Int32) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ConciliacaoOFX.Cd_ConciliacaoOFX,")
        sql.AppendLine("       ConciliacaoOFX.Cd_PessoaUsuaria,")
        sql.AppendLine("       ConciliacaoOFX.Cd_Usuario,")
        sql.AppendLine("       ConciliacaoOFX.Dt_Atualizacao,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        sql.AppendLine("FROM   ConciliacaoOFX")

        Dim Where As Boolean = Nothing

        If CdConciliacaoOFX <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ConciliacaoOFX.Cd_ConciliacaoOFX=@CdConciliacaoOFX")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ConciliacaoOFX.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Applies the same filters without the checksum column, so the result holds only the row's own
    ''' columns.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdConciliacaoOFX As Int32, ByRef CdPessoaUsuaria As Int32) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ConciliacaoOFX.Cd_ConciliacaoOFX,")
        sql.AppendLine("       ConciliacaoOFX.Cd_PessoaUsuaria,")
        sql.AppendLine("       ConciliacaoOFX.Cd_Usuario,")
        sql.AppendLine("       ConciliacaoOFX.Dt_Atualizacao")
        sql.AppendLine("FROM   ConciliacaoOFX")

        Dim Where As Boolean = Nothing

        If CdConciliacaoOFX <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ConciliacaoOFX.Cd_ConciliacaoOFX=@CdConciliacaoOFX")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ConciliacaoOFX.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Uses the same FROM and filters as _obterSQLSelect, so for an unchanged row the value matches
    ''' the No_CheckSum read there.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdConciliacaoOFX As Int32, ByRef CdPessoaUsuaria As Int32) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        sql.AppendLine("FROM   ConciliacaoOFX")

        Dim Where As Boolean = Nothing

        If CdConciliacaoOFX <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ConciliacaoOFX.Cd_ConciliacaoOFX=@CdConciliacaoOFX")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ConciliacaoOFX.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString

    End Function

#End Region

#Region "INSERT"

    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("INSERT INTO ConciliacaoOFX")
        sql.AppendLine("           (Cd_ConciliacaoOFX")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Usuario")
        sql.AppendLine("           ,Dt_Atualizacao)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_ConciliacaoOFX")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_Usuario")
        sql.AppendLine("           ,@Dt_Atualizacao)")

        Return sql.ToString

    End Function

#End Region

#Region "UPDATE"

    ''' <summary>
    ''' Only the user and the update date change, and the id and owner pair picks the row.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Update ConciliacaoOFX")
        sql.AppendLine("SET    Cd_Usuario = @Cd_Usuario")
        sql.AppendLine("      ,Dt_Atualizacao = @Dt_Atualizacao")
        sql.AppendLine("WHERE  Cd_ConciliacaoOFX = @Cd_ConciliacaoOFX")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString

    End Function

#End Region

#Region "DELETE"

    ''' <summary>
    ''' Deletes by the same id and owner pair as the update.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ConciliacaoOFX")
        sql.AppendLine("WHERE  Cd_ConciliacaoOFX = @Cd_ConciliacaoOFX")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString

    End Function

#End Region

#End Region

End Class
