' Validates a card-receivable settlement before _incluir or _alterar writes it. The only rule
' checked is that, while altering, the stored checksum still matches the one loaded.
Option Explicit On
Option Strict On

Imports System.Data.Common
Imports BriviLio.Valor.Comum

Partial Public Class BaixaRecebivelCartaoBO

    Private Sub _validar()
        Dim dal As IBaixaRecebivelCartaoDAL = FabricaDeDados.FabricarBaixaRecebivelCartaoDAL
        Dim erros As New List(Of ExceptionValidacaoVO)
        Dim erroEncontrado As Boolean = False

        ' Synchronisation skips the checksum test entirely.
        If Me.IcSincronizando Then Exit Sub

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then

            Dim NoCheckSumConsultado = dal._obterNoCheckSum(BDados, Me.CdBaixaRecebivelCartao, Me.CdPessoaUsuaria)

            If NoCheckSumConsultado <> Me.NoCheckSum Then
                erros.Add(New ExceptionValidacaoVO("CdBaixaRecebivelCartao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erroEncontrado = True
            End If
        End If

        ' With only the checksum rule, at most one error is collected. The message carries
        ' CdBaixaRecebivelCartao.
        If erroEncontrado Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdBaixaRecebivelCartao.ToString), Nothing, erros)
        End If

    End Sub

End Class
