' Runs just before a ParametroBoletoBO is written: _incluir and _alterar call _validar first, and
' it gathers every failed check before throwing a single ErroValidacaoException. In Alteracao mode
' it compares the stored NoCheckSum with the one _consultar loaded, so an edit to a row changed
' since it was read is refused.
Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class ParametroBoletoBO

#Region "Métodos privados"

    Private Function _consultarIdentificadorParametroBoleto(ByRef dal As IParametroBoletoDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Valida as propriedades do objeto antes de salvar
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub _validar()
        Dim dal As IParametroBoletoDAL = FabricaDeDados.FabricarParametroBoletoDAL()
        Dim listaErros As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False

        ' With IcSincronizando set, every check is skipped, including the checksum comparison.
        If IcSincronizando Then
            Exit Sub
        End If

        If NoEdicaoObjeto = TipoEdicao.Alteracao Then
            Dim noCheckSumAtual As Integer = dal._obterNoCheckSum(BDados, CdPessoaUsuaria)
            If noCheckSumAtual <> NoCheckSum Then
                listaErros.Add(New ExceptionValidacaoVO("CdParametroBoleto", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If
        End If

        If CdPessoaUsuaria = 0 Then
            listaErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            icErro = True
        End If

        If CdTipoRecebimentoBaixaBoleto = 0 Then
            listaErros.Add(New ExceptionValidacaoVO("CdTipoRecebimentoBaixaBoleto", "Obrigatório"))
            icErro = True
        End If

        ' Both zero fields together give two entries in one exception.
        If icErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdPessoaUsuaria.ToString()), Nothing, listaErros)
        End If
    End Sub

    #End Region

End Class
