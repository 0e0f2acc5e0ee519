' Builds SQL Server statement text for ParametroModoControleVendaCartao, whose rows are keyed by
' Cd_PessoaUsuaria and No_ModoControleVendaCartao and hold a date range, a sync flag and
' No_BDFezAtualizacao. One batch hands out mode numbers from a counter in SequenciadorGeral, while
' the insert takes the mode number as a parameter rather than generating it. The selects filter
' only on nonzero keys and, apart from the existence query, add a whole-row BINARY_CHECKSUM.
' Update and delete address one row by both keys. Each function only returns text, and the caller
' binds parameters and executes it.
Imports System.Text
Imports System.Data.Common

Friend Class ParametroModoControleVendaCartaoDALSQL

#Region "Select Identificador"

    ''' <summary>
    ''' The batch reads first and increments second, so the value returned comes from the counter
    ''' before the increment and the next call sees the following number. The result appends the
    ''' digits of Parametro.No_BD to the counter's digits and converts them back to integer: counter
    ''' 15 and No_BD 3 give '153', that is 153. Parametro is cross joined, so each Parametro row
    ''' yields one value, and a concatenation beyond the integer range makes the conversion raise an
    ''' error.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        sql.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        sql.AppendLine("WHERE  Nm_Atributo = 'No_ModoControleVendaCartao'")
        sql.AppendLine("UPDATE SequenciadorGeral ")
        sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("WHERE  Nm_Atributo = 'No_ModoControleVendaCartao'")


        Return sql.ToString

    End Function

#End Region

#Region "Select"

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoModoControleVendaCartao As Integer = 0) As String
        Dim sql As New StringBuilder
        'verificaçao primeira condiçao

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ParametroModoControleVendaCartao.Cd_PessoaUsuaria,")
        sql.AppendLine("       ParametroModoControleVendaCartao.Dt_Final,")
        sql.AppendLine("       ParametroModoControleVendaCartao.Dt_Inicial,")
        sql.AppendLine("       ParametroModoControleVendaCartao.Ic_Sincronizado,")
        sql.AppendLine("       ParametroModoControleVendaCartao.No_BDFezAtualizacao,")
        sql.AppendLine("       ParametroModoControleVendaCartao.No_ModoControleVendaCartao,")
        ' The checksum covers every column, so any change to a row shows up as a different
        ' No_CheckSum between two reads.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ParametroModoControleVendaCartao")

        Dim utilizouWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If utilizouWhere = False Then
                sql.AppendLine("WHERE    ")
                utilizouWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroModoControleVendaCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoModoControleVendaCartao <> 0 Then
            If utilizouWhere = False Then
                sql.AppendLine("WHERE    ")
                utilizouWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroModoControleVendaCartao.No_ModoControleVendaCartao=@NoModoControleVendaCartao")
        End If

        Return sql.ToString
    End Function

#End Region

#Region "Select Obter"

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect; the ByRef keys are only read, never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoModoControleVendaCartao As Integer) As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ParametroModoControleVendaCartao.Cd_PessoaUsuaria,")
        sql.AppendLine("       ParametroModoControleVendaCartao.Dt_Final,")
        sql.AppendLine("       ParametroModoControleVendaCartao.Dt_Inicial,")
        sql.AppendLine("       ParametroModoControleVendaCartao.Ic_Sincronizado,")
        sql.AppendLine("       ParametroModoControleVendaCartao.No_BDFezAtualizacao,")
        sql.AppendLine("       ParametroModoControleVendaCartao.No_ModoControleVendaCartao,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ParametroModoControleVendaCartao")

        Dim utilizouWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If utilizouWhere = False Then
                sql.AppendLine("WHERE    ")
                utilizouWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroModoControleVendaCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoModoControleVendaCartao <> 0 Then
            If utilizouWhere = False Then
                sql.AppendLine("WHERE    ")
                utilizouWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroModoControleVendaCartao.No_ModoControleVendaCartao=@NoModoControleVendaCartao")
        End If

        Return sql.ToString
    End Function

#End Region

    ''' <summary>
    ''' Returns the data columns for the same filter without the checksum, so its result only shows
    ''' which matching rows exist.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoModoControleVendaCartao As Integer) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ParametroModoControleVendaCartao.Cd_PessoaUsuaria,")
        sql.AppendLine("       ParametroModoControleVendaCartao.Dt_Final,")
        sql.AppendLine("       ParametroModoControleVendaCartao.Dt_Inicial,")
        sql.AppendLine("       ParametroModoControleVendaCartao.Ic_Sincronizado,")
        sql.AppendLine("       ParametroModoControleVendaCartao.No_BDFezAtualizacao,")
        sql.AppendLine("       ParametroModoControleVendaCartao.No_ModoControleVendaCartao")
        sql.AppendLine("FROM   ParametroModoControleVendaCartao")

        Dim utilizouWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If utilizouWhere = False Then
                sql.AppendLine("WHERE    ")
                utilizouWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroModoControleVendaCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoModoControleVendaCartao <> 0 Then
            If utilizouWhere = False Then
                sql.AppendLine("WHERE    ")
                utilizouWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroModoControleVendaCartao.No_ModoControleVendaCartao=@NoModoControleVendaCartao")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns only the checksum for the filtered rows, for comparison with a No_CheckSum read
    ''' earlier without reloading the columns.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoModoControleVendaCartao As Integer) As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ParametroModoControleVendaCartao")

        Dim utilizouWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If utilizouWhere = False Then
                sql.AppendLine("WHERE    ")
                utilizouWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroModoControleVendaCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoModoControleVendaCartao <> 0 Then
            If utilizouWhere = False Then
                sql.AppendLine("WHERE    ")
                utilizouWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroModoControleVendaCartao.No_ModoControleVendaCartao=@NoModoControleVendaCartao")
        End If

        Return sql.ToString
    End Function

#Region "Insert"

    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder

        ' Every column, including both keys, comes from a parameter, so the caller must already
        ' hold the mode number, for example one drawn by the identifier batch.
        sql.AppendLine("INSERT INTO ParametroModoControleVendaCartao")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Dt_Final")
        sql.AppendLine("           ,Dt_Inicial")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_BDFezAtualizacao")
        sql.AppendLine("           ,No_ModoControleVendaCartao)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Dt_Final")
        sql.AppendLine("           ,@Dt_Inicial")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_BDFezAtualizacao")
        sql.AppendLine("           ,@No_ModoControleVendaCartao)")

        Return sql.ToString

    End Function

#End Region

#Region "Update"

    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder

        ' Changes the date range, the sync flag and No_BDFezAtualizacao for one key pair; the keys
        ' themselves are never rewritten, and a missing pair updates no row.
        sql.AppendLine("Update ParametroModoControleVendaCartao")
        sql.AppendLine("SET    Dt_Final = @Dt_Final")
        sql.AppendLine("      ,Dt_Inicial = @Dt_Inicial")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_ModoControleVendaCartao = @No_ModoControleVendaCartao")

        Return sql.ToString
    End Function

#End Region

#Region "Delete"

    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder

        ' Deletes at most the row matching both keys and leaves the SequenciadorGeral counter
        ' unchanged.
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ParametroModoControleVendaCartao")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_ModoControleVendaCartao = @No_ModoControleVendaCartao")


        Return sql.ToString
    End Function

#End Region

End Class
