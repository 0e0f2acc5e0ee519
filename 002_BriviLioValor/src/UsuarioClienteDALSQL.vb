' Builds SQL text for the UsuarioCliente table and returns it as a string; nothing here opens a
' connection or binds values. The select builders turn each nonzero code or nonblank e-mail into a
' filter and skip the rest, so the caller must bind only the parameters whose filters were
' emitted. The selects use the parameter names @CdCliente, @CdPessoaUsuaria and @DsEmail. The
' insert, update and delete statements are fixed and use the underscored names @Cd_Cliente,
' @Cd_PessoaUsuaria and @Ds_Email. The functions share no state and can be called in any order.
Option Strict On
Option Explicit On

Imports System.Text
Imports System.Math
Imports System.Data.SqlClient

Friend Class UsuarioClienteDALSQL

    ''' <summary>
    ''' Obtem o SQL de select para obter identificadores de Usuario do Cliente
    ''' </summary>
    ''' <returns>String contendo o select</returns>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sqlTexto As New StringBuilder

        Return sqlTexto.ToString

    End Function

    ''' <summary>
    ''' Obtem o SQL de select que busca Usuario do Cliente parametrizadas
    ''' </summary>
    ''' <param name="CdCliente">Código do Cliente</param>
    ''' <param name="CdPessoaUsuaria">Código da Pessoa Usuaria</param>
    ''' <param name="DsEmail">Email de acesso</param>
    ''' <returns>String contendo o select</returns>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCliente As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0,
                                    Optional ByVal DsEmail As String = "") As String

        Dim sqlTexto As New StringBuilder

        ' The column list and its order match _obterSQLSelect exactly, so code that reads either
        ' result by name or position sees the same shape.
        sqlTexto.AppendLine("SELECT ")
        sqlTexto.AppendLine("       UsuarioCliente.Cd_Cliente,")
        sqlTexto.AppendLine("       UsuarioCliente.Cd_PessoaUsuaria,")
        sqlTexto.AppendLine("       UsuarioCliente.Ds_CriptoSenha,")
        sqlTexto.AppendLine("       UsuarioCliente.Ds_Email,")
        sqlTexto.AppendLine("       UsuarioCliente.Ic_AlterarSenhaProximoAcesso,")
        sqlTexto.AppendLine("       UsuarioCliente.No_NivelAcesso,")
        ' The Case has no Else, so any No_NivelAcesso value other than 1 or 9 yields NULL in
        ' Ds_NivelAcesso.
        sqlTexto.AppendLine("       Case UsuarioCliente.No_NivelAcesso When 1 Then 'USUÁRIO'")
        sqlTexto.AppendLine("                                          When 9 Then 'ADMINISTRADOR'")
        sqlTexto.AppendLine("       End As Ds_NivelAcesso,")
        ' BINARY_CHECKSUM(*) is computed over every column of the row, so a change to any stored
        ' column normally changes this value; _obterNoCheckSumSQLSelect returns the same
        ' expression on its own.
        sqlTexto.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlTexto.AppendLine("FROM   UsuarioCliente")
        ' The first active filter writes WHERE and sets this flag, and each later filter writes
        ' And instead. Example: CdCliente = 5, CdPessoaUsuaria = 0 and DsEmail = "ANA%" give WHERE
        ' Cd_Cliente=@CdCliente And Upper(Ds_Email) Like @DsEmail. With all defaults no WHERE is
        ' written and every row is returned.
        Dim iniciaWhere As Boolean
        ' Zero is the "no filter" value, so a client whose code is really 0 cannot be selected
        ' through this argument.
        If (CdCliente <> 0) Then
            If Not iniciaWhere Then
                sqlTexto.AppendLine("WHERE    ")
                iniciaWhere = True
            Else
                sqlTexto.AppendLine("         And ")
            End If
            sqlTexto.AppendLine("UsuarioCliente.Cd_Cliente=@CdCliente")
        End If
        If (CdPessoaUsuaria <> 0) Then
            If Not iniciaWhere Then
                sqlTexto.AppendLine("WHERE    ")
                iniciaWhere = True
            Else
                sqlTexto.AppendLine("         And ")
            End If
            sqlTexto.AppendLine("UsuarioCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' DsEmail must not be Nothing, because Trim is called on it; an all-blank string counts as
        ' no filter.
        If (DsEmail.Trim <> "") Then
            If Not iniciaWhere Then
                sqlTexto.AppendLine("WHERE    ")
                iniciaWhere = True
            Else
                sqlTexto.AppendLine("         And ")
            End If
            ' Only the column is uppercased. The bound value is used as given, so the caller must
            ' supply it in upper case and add any % or _ wildcards; without wildcards Like matches
            ' the whole e-mail.
            sqlTexto.AppendLine("Upper(UsuarioCliente.Ds_Email) Like @DsEmail")
        End If

        Return sqlTexto.ToString
      
    End Function

    ''' <summary>
    ''' Obtem o SQL de select que busca Usuario do Cliente
    ''' </summary>
    ''' <param name="CdCliente">Código do Cliente</param>
    ''' <param name="CdPessoaUsuaria">Código da Pessoa Usuaria</param>
    ''' <param name="DsEmail">Email de acesso</param>
    ''' <returns>String contendo o select</returns>
    Friend Shared Function _obterSQLSelect(ByRef CdCliente As Int32, ByRef CdPessoaUsuaria As Int32,
                                           ByRef DsEmail As String) As String

        ' For the same arguments this builds the same text as _consultarSQLSelect. The arguments
        ' are required and passed ByRef, but none is reassigned, so the caller's variables are
        ' left unchanged.
        Dim sqlTexto As New StringBuilder

        sqlTexto.AppendLine("SELECT ")
        sqlTexto.AppendLine("       UsuarioCliente.Cd_Cliente,")
        sqlTexto.AppendLine("       UsuarioCliente.Cd_PessoaUsuaria,")
        sqlTexto.AppendLine("       UsuarioCliente.Ds_CriptoSenha,")
        sqlTexto.AppendLine("       UsuarioCliente.Ds_Email,")
        sqlTexto.AppendLine("       UsuarioCliente.Ic_AlterarSenhaProximoAcesso,")
        sqlTexto.AppendLine("       UsuarioCliente.No_NivelAcesso,")
        sqlTexto.AppendLine("       Case UsuarioCliente.No_NivelAcesso When 1 Then 'USUÁRIO'")
        sqlTexto.AppendLine("                                          When 9 Then 'ADMINISTRADOR'")
        sqlTexto.AppendLine("       End As Ds_NivelAcesso,")
        sqlTexto.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlTexto.AppendLine("FROM   UsuarioCliente")
        Dim iniciaWhere As Boolean
        If (CdCliente <> 0) Then
            If Not iniciaWhere Then
                sqlTexto.AppendLine("WHERE    ")
                iniciaWhere = True
            Else
                sqlTexto.AppendLine("         And ")
            End If
            sqlTexto.AppendLine("UsuarioCliente.Cd_Cliente=@CdCliente")
        End If
        If (CdPessoaUsuaria <> 0) Then
            If Not iniciaWhere Then
                sqlTexto.AppendLine("WHERE    ")
                iniciaWhere = True
            Else
                sqlTexto.AppendLine("         And ")
            End If
            sqlTexto.AppendLine("UsuarioCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If (DsEmail.Trim <> "") Then
            If Not iniciaWhere Then
                sqlTexto.AppendLine("WHERE    ")
                iniciaWhere = True
            Else
                sqlTexto.AppendLine("         And ")
            End If
            sqlTexto.AppendLine("Upper(UsuarioCliente.Ds_Email) Like @DsEmail")
        End If

        Return sqlTexto.ToString

    End Function

    ''' <summary>
    ''' Obtem o SQL de select que verifica se existe o Usuario do Cliente.
    ''' </summary>
    ''' <param name="CdCliente">Código do Cliente</param>
    ''' <param name="CdPessoaUsuaria">Código da Pessoa Usuaria</param>
    ''' <param name="DsEmail">Email de acesso</param>
    ''' <returns>String contendo o select</returns>
    Friend Shared Function _existeSQLSelect(ByRef CdCliente As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DsEmail As String) As String

        Dim sqlTexto As New StringBuilder

        ' The filters work as in the other selects, but this list has no Ds_NivelAcesso label and
        ' no checksum. Callers that only test for returned rows do not depend on those columns.
        sqlTexto.AppendLine("SELECT ")
        sqlTexto.AppendLine("       UsuarioCliente.Cd_Cliente,")
        sqlTexto.AppendLine("       UsuarioCliente.Cd_PessoaUsuaria,")
        ' The stored password hash is returned here and by the other selects, so it travels to
        ' whatever code reads these rows.
        sqlTexto.AppendLine("       UsuarioCliente.Ds_CriptoSenha,")
        sqlTexto.AppendLine("       UsuarioCliente.Ds_Email,")
        sqlTexto.AppendLine("       UsuarioCliente.Ic_AlterarSenhaProximoAcesso,")
        sqlTexto.AppendLine("       UsuarioCliente.No_NivelAcesso")
        sqlTexto.AppendLine("FROM   UsuarioCliente")
        Dim iniciaWhere As Boolean
        If (CdCliente <> 0) Then
            If Not iniciaWhere Then
                sqlTexto.AppendLine("WHERE    ")
                iniciaWhere = True
            Else
                sqlTexto.AppendLine("         And ")
            End If
            sqlTexto.AppendLine("UsuarioCliente.Cd_Cliente=@CdCliente")
        End If
        If (CdPessoaUsuaria <> 0) Then
            If Not iniciaWhere Then
                sqlTexto.AppendLine("WHERE    ")
                iniciaWhere = True
            Else
                sqlTexto.AppendLine("         And ")
            End If
            sqlTexto.AppendLine("UsuarioCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If (DsEmail.Trim <> "") Then
            If Not iniciaWhere Then
                sqlTexto.AppendLine("WHERE    ")
                iniciaWhere = True
            Else
                sqlTexto.AppendLine("         And ")
            End If
            sqlTexto.AppendLine("Upper(UsuarioCliente.Ds_Email) Like @DsEmail")
        End If

        Return sqlTexto.ToString

    End Function

    ''' <summary>
    ''' Obtem o SQL de select que obtem NoCheckSum.
    ''' </summary>
    ''' <param name="CdCliente">Código do Cliente</param>
    ''' <param name="CdPessoaUsuaria">Código da Pessoa Usuaria</param>
    ''' <param name="DsEmail">Email de acesso</param>
    ''' <returns>String contendo o select</returns>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCliente As Int32, ByRef CdPessoaUsuaria As Int32,
                                                     ByRef DsEmail As String) As String

        Dim sqlTexto As New StringBuilder

        ' Only the row checksum is returned. With no active filter the result has one checksum per
        ' row of the whole table, not a single value.
        sqlTexto.AppendLine("SELECT ")
        sqlTexto.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlTexto.AppendLine("FROM   UsuarioCliente")
        Dim iniciaWhere As Boolean
        If (CdCliente <> 0) Then
            If Not iniciaWhere Then
                sqlTexto.AppendLine("WHERE    ")
                iniciaWhere = True
            Else
                sqlTexto.AppendLine("         And ")
            End If
            sqlTexto.AppendLine("UsuarioCliente.Cd_Cliente=@CdCliente")
        End If
        If (CdPessoaUsuaria <> 0) Then
            If Not iniciaWhere Then
                sqlTexto.AppendLine("WHERE    ")
                iniciaWhere = True
            Else
                sqlTexto.AppendLine("         And ")
            End If
            sqlTexto.AppendLine("UsuarioCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If (DsEmail.Trim <> "") Then
            If Not iniciaWhere Then
                sqlTexto.AppendLine("WHERE    ")
                iniciaWhere = True
            Else
                sqlTexto.AppendLine("         And ")
            End If
            sqlTexto.AppendLine("Upper(UsuarioCliente.Ds_Email) Like @DsEmail")
        End If

        Return sqlTexto.ToString

    End Function

    ''' <summary>
    ''' Obtem o SQL de Insert do Usuario do Cliente
    ''' </summary>
    ''' <returns>String contendo o insert</returns>
    Friend Shared Function _consultarSQLInsert() As String

        Dim sqlTexto As New StringBuilder

        ' All six columns are written, so the caller must bind every underscored parameter,
        ' including Ds_CriptoSenha and No_NivelAcesso; there are no defaults here.
        sqlTexto.AppendLine("INSERT INTO UsuarioCliente")
        sqlTexto.AppendLine("           (Cd_Cliente")
        sqlTexto.AppendLine("           ,Cd_PessoaUsuaria")
        sqlTexto.AppendLine("           ,Ds_CriptoSenha")
        sqlTexto.AppendLine("           ,Ds_Email")
        sqlTexto.AppendLine("           ,Ic_AlterarSenhaProximoAcesso")
        sqlTexto.AppendLine("           ,No_NivelAcesso)")
        sqlTexto.AppendLine("VALUES")
        sqlTexto.AppendLine("           (@Cd_Cliente")
        sqlTexto.AppendLine("           ,@Cd_PessoaUsuaria")
        sqlTexto.AppendLine("           ,@Ds_CriptoSenha")
        sqlTexto.AppendLine("           ,@Ds_Email")
        sqlTexto.AppendLine("           ,@Ic_AlterarSenhaProximoAcesso")
        sqlTexto.AppendLine("           ,@No_NivelAcesso)")

        Return sqlTexto.ToString

    End Function

    ''' <summary>
    ''' Obtem o SQL de Update do Usuario do Cliente
    ''' </summary>
    ''' <returns>String conendo o update</returns>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sqlTexto As New StringBuilder

        ' Ds_Email appears only in the WHERE clause and never in SET, so this statement cannot
        ' change a user's e-mail. Cd_Cliente and Cd_PessoaUsuaria likewise stay fixed.
        sqlTexto.AppendLine("Update UsuarioCliente")
        sqlTexto.AppendLine("SET    Ds_CriptoSenha = @Ds_CriptoSenha")
        sqlTexto.AppendLine("      ,Ic_AlterarSenhaProximoAcesso = @Ic_AlterarSenhaProximoAcesso")
        sqlTexto.AppendLine("      ,No_NivelAcesso = @No_NivelAcesso")
        ' The row is matched by the client code, the person code and the e-mail together, using
        ' exact equality with no Upper or Like. An e-mail that differs only in case matches
        ' nothing, and the statement then updates zero rows without raising an error.
        sqlTexto.AppendLine("WHERE  Cd_Cliente = @Cd_Cliente")
        sqlTexto.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sqlTexto.AppendLine("       And Ds_Email = @Ds_Email")

        Return sqlTexto.ToString

    End Function

    ''' <summary>
    ''' Obtem o SQL de Delete do Usuario do Cliente
    ''' </summary>
    ''' <returns>String conendo o delete</returns>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sqlTexto As New StringBuilder

        ' The key triple is the same as in the update, compared exactly. Each bound e-mail must
        ' match the stored text character for character for the row to be removed.
        sqlTexto.AppendLine("DELETE ")
        sqlTexto.AppendLine("FROM   UsuarioCliente")
        sqlTexto.AppendLine("WHERE  Cd_Cliente = @Cd_Cliente")
        sqlTexto.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sqlTexto.AppendLine("       And Ds_Email = @Ds_Email")

        Return sqlTexto.ToString

    End Function

End Class
