' Runs before a ParametroColetaDeSangriaBO is written: _incluir and _alterar call _validar before
' the data layer. It checks no required fields and only refuses stale edits, comparing the stored
' NoCheckSum for CdPessoaUsuaria with the value _consultar loaded.
Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class ParametroColetaDeSangriaBO

#Region "Métodos privados"

    Private Function _consultarIdentificadorParametroColetaDeSangria(ByRef dal As IParametroColetaDeSangriaDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Valida as propriedades do objeto antes de salvar
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub _validar()
        Dim dal As IParametroColetaDeSangriaDAL = FabricaDeDados.FabricarParametroColetaDeSangriaDAL()
        Dim listaErros As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False

        ' Sync runs skip the checksum check entirely.
        If IcSincronizando Then
            Exit Sub
        End If

        ' When _salvar picks _alterar through _existe, NoEdicaoObjeto is not Alteracao, so this
        ' check does not run.
        If NoEdicaoObjeto = TipoEdicao.Alteracao Then
            Dim noCheckSumAtual As Integer = dal._obterNoCheckSum(BDados, CdPessoaUsuaria)
            If noCheckSumAtual <> NoCheckSum Then
                listaErros.Add(New ExceptionValidacaoVO("CdParametroColetaDeSangria", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If
        End If

        If icErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdPessoaUsuaria.ToString()), Nothing, listaErros)
        End If
    End Sub

    #End Region

End Class
