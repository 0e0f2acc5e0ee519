' Builds SQL Server statement text for ParametroPortalCliente, where Cd_PessoaUsuaria alone
' selects the rows, each holding a connection id and a portal nickname. The general select can
' filter by any mix of the three columns. The obtain, existence, checksum, update and delete
' statements work from the user code only. Each function returns text for the caller to bind and
' run, and the selects other than the existence query include a whole-row BINARY_CHECKSUM as
' No_CheckSum.
Imports System.Text
Imports System.Data.Common

Friend Class ParametroPortalClienteDALSQL

#Region "Select Identificador"

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder

        Return sql.ToString

    End Function

#End Region

#Region "Select"

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal IdConexaoControlador As Integer = 0, Optional ByVal NmApelidoPortalCliente As String = "") As String
        Dim sql As New StringBuilder
        'verificaçao primeira condiçao

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ParametroPortalCliente.Cd_PessoaUsuaria,")
        sql.AppendLine("       ParametroPortalCliente.Id_ConexaoControlador,")
        sql.AppendLine("       ParametroPortalCliente.Nm_ApelidoPortalCliente,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ParametroPortalCliente")

        Dim utilizouWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If utilizouWhere = False Then
                sql.AppendLine("WHERE    ")
                utilizouWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroPortalCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If IdConexaoControlador <> 0 Then
            If utilizouWhere = False Then
                sql.AppendLine("WHERE    ")
                utilizouWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroPortalCliente.Id_ConexaoControlador=@IdConexaoControlador")
        End If

        If NmApelidoPortalCliente.Trim <> "" Then
            If utilizouWhere = False Then
                sql.AppendLine("WHERE    ")
                utilizouWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' The column is upper-cased but the parameter value is not changed here, so a
            ' case-insensitive match needs the caller to bind an upper-case pattern. LIKE
            ' wildcards in that value widen the match, so 'AB%' matches 'abcd'. Trim only decides
            ' whether to filter; the bound value isn't trimmed.
            sql.AppendLine("Upper(ParametroPortalCliente.Nm_ApelidoPortalCliente) Like @NmApelidoPortalCliente")
        End If

        Return sql.ToString
    End Function

#End Region

#Region "Select Obter"

    ''' <summary>
    ''' With a nonzero code this reads the rows for that user; with 0 it reads every row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ParametroPortalCliente.Cd_PessoaUsuaria,")
        sql.AppendLine("       ParametroPortalCliente.Id_ConexaoControlador,")
        sql.AppendLine("       ParametroPortalCliente.Nm_ApelidoPortalCliente,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ParametroPortalCliente")
        Dim utilizouWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If utilizouWhere = False Then
                sql.AppendLine("WHERE    ")
                utilizouWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroPortalCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString
    End Function

#End Region

    ''' <summary>
    ''' Uses the same filter as _obterSQLSelect but returns the columns without the checksum.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ParametroPortalCliente.Cd_PessoaUsuaria,")
        sql.AppendLine("       ParametroPortalCliente.Id_ConexaoControlador,")
        sql.AppendLine("       ParametroPortalCliente.Nm_ApelidoPortalCliente")
        sql.AppendLine("FROM   ParametroPortalCliente")

        Dim utilizouWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If utilizouWhere = False Then
                sql.AppendLine("WHERE    ")
                utilizouWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroPortalCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns only the checksum for the user's rows, to compare with an earlier No_CheckSum
    ''' without reading the columns.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ParametroPortalCliente")

        Dim utilizouWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If utilizouWhere = False Then
                sql.AppendLine("WHERE    ")
                utilizouWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroPortalCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString
    End Function

#Region "Insert"

    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO ParametroPortalCliente")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Id_ConexaoControlador")
        sql.AppendLine("           ,Nm_ApelidoPortalCliente)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Id_ConexaoControlador")
        sql.AppendLine("           ,@Nm_ApelidoPortalCliente)")

        Return sql.ToString

    End Function

#End Region

#Region "Update"

    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder

        ' Rewrites the connection id and nickname of the rows with the given user code; the code
        ' itself is left unchanged.
        sql.AppendLine("Update ParametroPortalCliente")
        sql.AppendLine("SET    Id_ConexaoControlador = @Id_ConexaoControlador")
        sql.AppendLine("      ,Nm_ApelidoPortalCliente = @Nm_ApelidoPortalCliente")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString
    End Function

#End Region

#Region "Delete"

    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder

        ' Filters by user code alone, so this removes every row carrying that code.
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ParametroPortalCliente")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")


        Return sql.ToString
    End Function

#End Region

End Class
