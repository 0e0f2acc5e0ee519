' Adds the NmCidade property and the validation that _incluir and _alterar run before a
' neighbourhood is written.
Option Explicit On
Option Strict On

Imports System.Data.Common
Imports BriviLio.Valor.Comum

Partial Public Class BairroBO

	Dim _NmCidade As String

	''' <summary>
	''' Unlike the edited fields, setting this never raises _icFoiAtualizado, and _objetoEIgual
	''' ignores it.
	''' </summary>
	Public Property NmCidade As String
		Get
			Return _NmCidade
		End Get
		Set(value As String)
			_NmCidade = value
		End Set
	End Property

	Private Sub _validar()
		Dim dal As IBairroDAL = FabricaDeDados.FabricarBairroDAL
		Dim erros As New List(Of ExceptionValidacaoVO)
		Dim erroEncontrado As Boolean = False

		' During synchronisation every check, including the checksum test, is skipped.
		If Me.IcSincronizando Then Exit Sub

		If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then

			' If the stored checksum no longer equals the one loaded by _consultar, the row
			' changed after it was read, and the alteration is refused.
			Dim NoCheckSumConsultado = dal._obterNoCheckSum(BDados, Me.CdBairro)

			If NoCheckSumConsultado <> Me.NoCheckSum Then
				erros.Add(New ExceptionValidacaoVO("CdBairro", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				erroEncontrado = True
			End If
		End If

		If Me.CdBairro = 0 Then
			erros.Add(New ExceptionValidacaoVO("CdBairro", "Obrigatório"))
			erroEncontrado = True
		End If

		If Me.NmBairro = String.Empty Then
			erros.Add(New ExceptionValidacaoVO("NmBairro", "Obrigatório"))
			erroEncontrado = True
		End If

		If Me.CdCidade = 0 Then
			erros.Add(New ExceptionValidacaoVO("CdCidade", "Obrigatório"))
			erroEncontrado = True
		End If

		' Failures are collected first, so a single exception reports every missing field at once.
		If erroEncontrado Then
			Throw New ErroValidacaoException(String.Format("Erro na validação da Bairro {0}", Me.CdBairro.ToString), Nothing, erros)
		End If

	End Sub

End Class
