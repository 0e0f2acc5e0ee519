' Declares entry points into a native printer library loaded from a fixed absolute path, and turns
' that library's integer return codes into Portuguese messages for display. The imported functions
' print an NFC-e receipt from a sale XML, a web service return path and a QR code link, locate the
' device's port and speed, send a BMP file, print text and read the printer status. The shared
' iRetorno field is a single value for the whole process, not one per caller. TrataRetorno does
' not call the library and depends only on the code it is given.
Imports System.Runtime.InteropServices

Namespace DarumaFramework_NFCe
Public Class DarumaDR800
    'Variaveis DR800 DarumaFramework DLL
    Public Shared iRetorno As Integer

    'Metodo para imprimir cupom DR 800
    <DllImport("C:\Valor5\Daruma\DarumaFrameWork.dll")>
    Public Shared Function iCFImprimir_NFCe_Daruma(ByVal pszPathXMLVenda As String, ByVal strPathRetornoWS As String, ByVal pszLinkQrCode As String, ByVal iNumColunas As Integer, ByVal iTipoNF As Integer) As Integer
    End Function
    'Metodo DR800 DarumaFramework DLL para identificar porta de comunicação do aparelho
    <DllImport("C:\Valor5\Daruma\DarumaFrameWork.dll")>
    Public Shared Function eBuscarPortaVelocidade_DUAL_DarumaFramework() As Integer
    End Function

    ''' <summary>
    ''' Like the other imports, this one has no CharSet, so String arguments are marshalled as ANSI.
    ''' If the DLL is missing from the fixed path, the first call throws DllNotFoundException rather
    ''' than returning an error code.
    ''' </summary>
    <DllImport("C:\Valor5\Daruma\DarumaFrameWork.dll")>
    Public Shared Function iEnviarBMP_DUAL_DarumaFramework(ByVal ByValstArqOrigem As String) As Integer
    End Function

    ''' <summary>
    ''' The text and the integer size are passed through unchanged. Any check on their agreement
    ''' happens inside the native library.
    ''' </summary>
    <DllImport("C:\Valor5\Daruma\DarumaFrameWork.dll")>
    Public Shared Function iImprimirTexto_DUAL_DarumaFramework(ByVal stTexto As String, ByVal iTam As Integer) As Integer
    End Function

    ''' <summary>
    ''' The status comes back as a raw integer, and nothing here interprets it.
    ''' </summary>
    <DllImport("C:\Valor5\Daruma\DarumaFrameWork.dll")>
    Public Shared Function rStatusImpressora_DUAL_DarumaFramework() As Integer
    End Function

    ''' <summary>
    ''' Pure lookup from a return code to a message: known codes give a string prefixed with the
    ''' code in brackets, so TrataRetorno(-130) gives "[-130] - NFCe ja aberta!".
    ''' </summary>
    Public Shared Function TrataRetorno(ByVal iRetMetodo As Integer) As String
        Dim strMsgRetorno As String = String.Empty

        ' Zero means the non-fiscal printer could not be reached, and only 1 means success.
        ' Callers must not treat 0 as success, as many APIs do.
        Select Case iRetMetodo
            Case 0
                strMsgRetorno = "[0] - Não foi possível comunicar com a impressora não fiscal!"
            Case 1
                strMsgRetorno = "[1] - Comando executado com sucesso!"
            Case -1
                strMsgRetorno = "[-1] - Erro encontrado na execução do método!"
            Case -2
                strMsgRetorno = "[-2] - Chave Inválida (Erro retornado pelo webservice)!"
            Case -3
                strMsgRetorno = "[-3] - Falha no schema XML (Erro retornado pelo webservice)!"
            Case -4
                strMsgRetorno = "[-4] - XML fora do padrão (Erro retornado pelo webservice)!"
            Case -5
                strMsgRetorno = "[-5] - Erro genérico (Erro retornado pelo webservice)!"
            Case -6
                strMsgRetorno = "[-6] - Nota já cadastrada na base de dados!"
            Case -8
                strMsgRetorno = "[-8] - Usuário não Autorizado!"
            Case -9
                strMsgRetorno = "[-9] - Usuário não Licenciado!"
            Case -10
                strMsgRetorno = "[-10] - Documento e Ambiente não identificados!"
            Case -11
                strMsgRetorno = "[-11] - Índice inexistente passado como parâmetro!"
            Case -12
                strMsgRetorno = "[-12] - Pagamento informado não existe no cupom!"
            Case -13
                strMsgRetorno = "[-13] - Tipo de Documento não identificado!"
            Case -14
                strMsgRetorno = "[-14] -  Erro retornado pelo WebService!"
            ' The codes are not contiguous. Values such as -7, -15 to -20 or any positive value
            ' other than 1 have no case of their own and reach Case Else.
            Case -21
                strMsgRetorno = "[-21] - Não existe acréscimo ou desconto a ser cancelado!"
            Case -30
                strMsgRetorno = "[-30] - Lista não possui itens!"
            Case -31
                strMsgRetorno = "[-31] - Quantidade informada não pode ser maior que a quantidade vendida!"
            Case -40
                strMsgRetorno = "[-40] - Tag xml não encontrada!"
            Case -52
                strMsgRetorno = "[-52] - Erro ao gravar em arquivo temporário!"
            Case -99
                strMsgRetorno = "[-99] - Parâmetro inválido ou ponteiro nulo de parâmetro!"
            Case -100
                strMsgRetorno = "[-100] - Estado do cupom inválido para execução o método!"
            Case -103
                strMsgRetorno = "[-103] - Não foram encontradas as DLLs auxiliares (WS_Framework.dll e GNE_Framework.dll)!"
            Case -109
                strMsgRetorno = "[-109] - Chave IDE\indPres com preenchimento incorreto!"
            Case -120
                strMsgRetorno = "[-120] - Encontrada tag inválida!"
            Case -121
                strMsgRetorno = "[-121] - Estrutura Invalida!"
            Case -122
                strMsgRetorno = "[-122] - Tag obrigatória não foi informada!"
            Case -123
                strMsgRetorno = "[-123] - Tag obrigatória não tem valor preenchido!"
            Case -130
                strMsgRetorno = "[-130] - NFCe ja aberta!"
            Case -131
                strMsgRetorno = "[-131] - NFCe não aberta!"
            Case -132
                strMsgRetorno = "[-132] - NFCe não em fase de venda!"
            Case -133
                strMsgRetorno = "[-133] - NFCe não em fase de totalização!"
            Case -134
                strMsgRetorno = "[-134] - NFCe não em fase de pagamento!"
            Case -135
                strMsgRetorno = "[-135] - NFCe não em fase de encerramento!"
            ' Unlisted codes get a generic text without the number in brackets, so the original
            ' code is lost from the message.
            Case Else
                strMsgRetorno = "Erro desconhecido"
        End Select

        ' The result is never empty, because every path through the Select assigns a message.
        Return strMsgRetorno
    End Function

End Class
End Namespace
