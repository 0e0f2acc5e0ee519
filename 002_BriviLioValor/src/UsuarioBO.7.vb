' Checks a user object before it is saved and raises every problem found in one exception.
' Validation is skipped while the object is syncing. On an update, the stored checksum must match
' the one the object holds. The person code, user code and name are always required. A data-layer
' object from FabricaDeDados supplies the stored checksum.
Partial Public Class UsuarioBO

#Region "Métodos Privados"

    ''' <summary>
    ''' Returns whatever identifier the data layer gives for this object's BDados.
    ''' </summary>
    Private Function _consultarIdentificadorUsuario(ByRef dal As IUsuarioDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()

        Dim dal As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL()
        Dim listaDeExceptionsValidacao As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim possuiErroDeValidacao As Boolean = False
        Dim noCheckSumAtual As Integer

        'Não valida se estiver sincronizando
        If Me.IcSincronizando Then
            Exit Sub
        End If

        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' A stored checksum that differs from NoCheckSum means the record changed after this
            ' object was read, so the update is refused.
            noCheckSumAtual = dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.CdUsuario)
            If noCheckSumAtual <> Me.NoCheckSum Then
                listaDeExceptionsValidacao.Add(New ExceptionValidacaoVO("CdUsuario", "Esta alteração não é permitido pois o registro esta desatualizado '" & _
                                                                        "Obtenha uma nova pesquisa antes de alteralo'"))
                possuiErroDeValidacao = True
            End If
        ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then

        End If

        ' A code of zero counts as missing. Checks keep running, so every failing field is
        ' reported together.
        If Me.CdPessoaUsuaria = 0 Then
            listaDeExceptionsValidacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            possuiErroDeValidacao = True
        End If


        If Me.CdUsuario = 0 Then
            listaDeExceptionsValidacao.Add(New ExceptionValidacaoVO("CdUsuario", "Obrigatório"))
            possuiErroDeValidacao = True
        End If


        If Me.NmUsuario = String.Empty Then
            listaDeExceptionsValidacao.Add(New ExceptionValidacaoVO("NmUsuario", "Obrigatório"))
            possuiErroDeValidacao = True
        End If


        ' The exception carries the full error list with the user code in its message.
        If possuiErroDeValidacao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Usuario {0}", Me.CdUsuario.ToString()), Nothing, listaDeExceptionsValidacao)
        End If

    End Sub

#End Region

End Class
