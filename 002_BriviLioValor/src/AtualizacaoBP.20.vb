' Copies single records of the NCM-related and price-negotiation tables from the server database
' into the local database, one pending synchronization entry at a time. Each _receber function
' splits the entry's DsChave on semicolons into a fixed number of key parts and reads the record
' through a BP bound to ServidorBDados. It then rebinds the returned BO to LocalBDados, saves it
' with IcSincronizando set, and finally deletes the entry on the server through
' _excluirSincronizacaoServidor. Every function shares one error path: the failure is raised
' through the Andamento event and written to the text log, then either rethrown for two
' connection-loss messages or turned into a False result. ServidorBDados, LocalBDados and
' usuarioVO are class state read by every function.
#Region "Imports"

Imports System.Xml.XPath
Imports System.Security.Cryptography.X509Certificates
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.ModuloXML
Imports BriviLio.Valor.Comum.Enumerador

#End Region

Partial Public Class AtualizacaoBP

#Region " Métodos "

    ''' <summary>
    ''' Copies one NCMCapituloCEST record from server to local and returns True, also when the
    ''' server has no row for the key; a handled failure returns False. DsChave needs at least two
    ''' semicolon-separated parts: "10;2" gives keys "10" and "2" and extra parts are ignored, while
    ''' a single part makes arrChave(1) throw, which lands in the Catch and yields False.
    ''' </summary>
    Private Function _receberNCMCapituloCEST(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim arrChave As String()
        Dim strChave1, strChave2 As String
        Dim objNCMCapituloCESTBO As NCMCapituloCESTBO = Nothing
        Dim objNCMCapituloCESTBP As NCMCapituloCESTBP
        Dim objNCMCapituloCESTBOChave As NCMCapituloCESTBP

        Try

            ' The key lookup runs against the server database; the record it returns is rebound to
            ' the local database further down before it is saved.
            objNCMCapituloCESTBOChave = New NCMCapituloCESTBP(ServidorBDados, usuarioVO)
            objNCMCapituloCESTBP = New NCMCapituloCESTBP(LocalBDados, usuarioVO)
            objNCMCapituloCESTBO = New NCMCapituloCESTBO(LocalBDados)

            ' A key with fewer parts than this function reads throws an index error here, so the
            ' bad entry is reported, logged and left on the server rather than deleted.
            arrChave = SincronizacaoBO.DsChave.Split(";")
            strChave1 = arrChave(0)
            strChave2 = arrChave(1)

            ' When _obter gives Nothing, the save is skipped but control still reaches the
            ' deletion below, so the entry is consumed either way.
            objNCMCapituloCESTBO = objNCMCapituloCESTBOChave._obter(strChave1, strChave2)

            If Not (objNCMCapituloCESTBO Is Nothing) Then
                ' Set before _salvar so the flag is already in effect during that save.
                objNCMCapituloCESTBO.IcSincronizando = True
                ' Rebinds the object that was read from the server to LocalBDados, so that the
                ' following _salvar targets the local database.
                objNCMCapituloCESTBO.DefinirBDados(LocalBDados)
                objNCMCapituloCESTBO._salvar()
            End If

            ' Reached only after the local save returned without error; if any earlier step
            ' throws, this call is skipped and the entry stays on the server.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            ' Reports the failure with the processed and total counts, the table label, the
            ' exception text and the fixed value 3, and then logs it under "Sincronizacao" with
            ' the full exception.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela NCMCapituloCEST", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Only these two connection messages, matched as substrings of the exception text, are
            ' rethrown so the caller sees the lost connection; every other error, including
            ' key-parsing and save errors, is reported, logged and returned as False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Same flow as _receberNCMCapituloCEST, applied to NCMItem with a four-part key: "a;b;c;d"
    ''' passes all four parts to _obter, while a three-part key throws at arrChave(3) and returns
    ''' False.
    ''' </summary>
    Private Function _receberNCMItem(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim arrChave As String()
        Dim strChave1, strChave2, strChave3, strChave4 As String
        Dim objNCMItemBO As NCMItemBO = Nothing
        Dim objNCMItemBP As NCMItemBP
        Dim objNCMItemBOChave As NCMItemBP

        Try

            objNCMItemBOChave = New NCMItemBP(ServidorBDados, usuarioVO)
            objNCMItemBP = New NCMItemBP(LocalBDados, usuarioVO)
            objNCMItemBO = New NCMItemBO(LocalBDados)

            arrChave = SincronizacaoBO.DsChave.Split(";")
            strChave1 = arrChave(0)
            strChave2 = arrChave(1)
            strChave3 = arrChave(2)
            strChave4 = arrChave(3)

            ' Parts are passed by position, so their order in DsChave must match the parameter
            ' order of _obter.
            objNCMItemBO = objNCMItemBOChave._obter(strChave1, strChave2, strChave3, strChave4)

            If Not (objNCMItemBO Is Nothing) Then
                objNCMItemBO.IcSincronizando = True
                objNCMItemBO.DefinirBDados(LocalBDados)
                objNCMItemBO._salvar()
            End If

            ' The entry is deleted only after a successful save or when the server row is gone.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela NCMItem", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Connection loss propagates to the caller; any other failure leaves this entry in
            ' place and returns False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Copies one NCMItemCEST record and needs five key parts; "a;b;c;d;e" maps one part to each
    ''' variable, and anything shorter fails at the first missing index and returns False.
    ''' </summary>
    Private Function _receberNCMItemCEST(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim arrChave As String()
        Dim strChave1, strChave2, strChave3, strChave4, strChave5 As String
        Dim objNCMItemCESTBO As NCMItemCESTBO = Nothing
        Dim objNCMItemCESTBP As NCMItemCESTBP
        Dim objNCMItemCESTBOChave As NCMItemCESTBP

        Try

            objNCMItemCESTBOChave = New NCMItemCESTBP(ServidorBDados, usuarioVO)
            objNCMItemCESTBP = New NCMItemCESTBP(LocalBDados, usuarioVO)
            objNCMItemCESTBO = New NCMItemCESTBO(LocalBDados)

            arrChave = SincronizacaoBO.DsChave.Split(";")
            strChave1 = arrChave(0)
            strChave2 = arrChave(1)
            strChave3 = arrChave(2)
            strChave4 = arrChave(3)
            strChave5 = arrChave(4)

            ' All five parts go to the server-side lookup in the order they appear in DsChave.
            objNCMItemCESTBO = objNCMItemCESTBOChave._obter(strChave1, strChave2, strChave3, strChave4, strChave5)

            If Not (objNCMItemCESTBO Is Nothing) Then
                objNCMItemCESTBO.IcSincronizando = True
                objNCMItemCESTBO.DefinirBDados(LocalBDados)
                ' The save targets LocalBDados because of the rebind on the line above.
                objNCMItemCESTBO._salvar()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela NCMItemCEST", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Same connection-message check as the other functions: a match rethrows, any other
            ' message returns False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Copies one NCMPosicao record using a two-part key, the same shape as
    ''' _receberNCMCapituloCEST; "84;01" reads keys "84" and "01".
    ''' </summary>
    Private Function _receberNCMPosicao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim arrChave As String()
        Dim strChave1, strChave2 As String
        Dim objNCMPosicaoBO As NCMPosicaoBO = Nothing
        Dim objNCMPosicaoBP As NCMPosicaoBP
        Dim objNCMPosicaoBOChave As NCMPosicaoBP

        Try

            objNCMPosicaoBOChave = New NCMPosicaoBP(ServidorBDados, usuarioVO)
            objNCMPosicaoBP = New NCMPosicaoBP(LocalBDados, usuarioVO)
            objNCMPosicaoBO = New NCMPosicaoBO(LocalBDados)

            arrChave = SincronizacaoBO.DsChave.Split(";")
            strChave1 = arrChave(0)
            strChave2 = arrChave(1)

            ' A missing server row leaves nothing to save, but the entry is still removed below
            ' and True is returned.
            objNCMPosicaoBO = objNCMPosicaoBOChave._obter(strChave1, strChave2)

            If Not (objNCMPosicaoBO Is Nothing) Then
                objNCMPosicaoBO.IcSincronizando = True
                objNCMPosicaoBO.DefinirBDados(LocalBDados)
                objNCMPosicaoBO._salvar()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            ' The table label in the message is the only part of this report that differs between
            ' the functions.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela NCMPosicao", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Copies one NCMPosicaoCEST record using a three-part key; a two-part DsChave fails at
    ''' arrChave(2) and returns False without deleting the entry.
    ''' </summary>
    Private Function _receberNCMPosicaoCEST(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim arrChave As String()
        Dim strChave1, strChave2, strChave3 As String
        Dim objNCMPosicaoCESTBO As NCMPosicaoCESTBO = Nothing
        Dim objNCMPosicaoCESTBP As NCMPosicaoCESTBP
        Dim objNCMPosicaoCESTBOChave As NCMPosicaoCESTBP

        Try

            objNCMPosicaoCESTBOChave = New NCMPosicaoCESTBP(ServidorBDados, usuarioVO)
            objNCMPosicaoCESTBP = New NCMPosicaoCESTBP(LocalBDados, usuarioVO)
            objNCMPosicaoCESTBO = New NCMPosicaoCESTBO(LocalBDados)

            arrChave = SincronizacaoBO.DsChave.Split(";")
            strChave1 = arrChave(0)
            strChave2 = arrChave(1)
            strChave3 = arrChave(2)

            ' The three parts must follow the order of the _obter parameters.
            objNCMPosicaoCESTBO = objNCMPosicaoCESTBOChave._obter(strChave1, strChave2, strChave3)

            If Not (objNCMPosicaoCESTBO Is Nothing) Then
                objNCMPosicaoCESTBO.IcSincronizando = True
                objNCMPosicaoCESTBO.DefinirBDados(LocalBDados)
                objNCMPosicaoCESTBO._salvar()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela NCMPosicaoCEST", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Rethrows only on the two connection messages and returns False otherwise.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Copies one NCMSubItem record using a five-part key, the same key size as
    ''' _receberNCMItemCEST.
    ''' </summary>
    Private Function _receberNCMSubItem(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim arrChave As String()
        Dim strChave1, strChave2, strChave3, strChave4, strChave5 As String
        Dim objNCMSubItemBO As NCMSubItemBO = Nothing
        Dim objNCMSubItemBP As NCMSubItemBP
        Dim objNCMSubItemBOChave As NCMSubItemBP

        Try

            objNCMSubItemBOChave = New NCMSubItemBP(ServidorBDados, usuarioVO)
            objNCMSubItemBP = New NCMSubItemBP(LocalBDados, usuarioVO)
            objNCMSubItemBO = New NCMSubItemBO(LocalBDados)

            arrChave = SincronizacaoBO.DsChave.Split(";")
            strChave1 = arrChave(0)
            strChave2 = arrChave(1)
            strChave3 = arrChave(2)
            strChave4 = arrChave(3)
            strChave5 = arrChave(4)

            ' The lookup reads from ServidorBDados through the key BP built at the top of the Try.
            objNCMSubItemBO = objNCMSubItemBOChave._obter(strChave1, strChave2, strChave3, strChave4, strChave5)

            If Not (objNCMSubItemBO Is Nothing) Then
                objNCMSubItemBO.IcSincronizando = True
                objNCMSubItemBO.DefinirBDados(LocalBDados)
                objNCMSubItemBO._salvar()
            End If

            ' Reached only when every preceding step succeeded, so a failed save keeps the entry
            ' for a later pass.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela NCMSubItem", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Copies one NCMSubItemCEST record and needs six key parts, the most of any function here;
    ''' "a;b;c;d;e;f" fills strChave1 to strChave6.
    ''' </summary>
    Private Function _receberNCMSubItemCEST(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim arrChave As String()
        Dim strChave1, strChave2, strChave3, strChave4, strChave5, strChave6 As String
        Dim objNCMSubItemCESTBO As NCMSubItemCESTBO = Nothing
        Dim objNCMSubItemCESTBP As NCMSubItemCESTBP
        Dim objNCMSubItemCESTBOChave As NCMSubItemCESTBP

        Try

            objNCMSubItemCESTBOChave = New NCMSubItemCESTBP(ServidorBDados, usuarioVO)
            objNCMSubItemCESTBP = New NCMSubItemCESTBP(LocalBDados, usuarioVO)
            objNCMSubItemCESTBO = New NCMSubItemCESTBO(LocalBDados)

            arrChave = SincronizacaoBO.DsChave.Split(";")
            strChave1 = arrChave(0)
            strChave2 = arrChave(1)
            strChave3 = arrChave(2)
            strChave4 = arrChave(3)
            strChave5 = arrChave(4)
            ' With only five parts, this index throws and the function returns False.
            strChave6 = arrChave(5)

            objNCMSubItemCESTBO = objNCMSubItemCESTBOChave._obter(strChave1, strChave2, strChave3, strChave4, strChave5, strChave6)

            If Not (objNCMSubItemCESTBO Is Nothing) Then
                objNCMSubItemCESTBO.IcSincronizando = True
                objNCMSubItemCESTBO.DefinirBDados(LocalBDados)
                ' IcSincronizando and the local binding were both set just before this save.
                objNCMSubItemCESTBO._salvar()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela NCMSubItemCEST", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Copies one NCMSubPosicao record using a three-part key, with the same flow as
    ''' _receberNCMPosicaoCEST.
    ''' </summary>
    Private Function _receberNCMSubPosicao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim arrChave As String()
        Dim strChave1, strChave2, strChave3 As String
        Dim objNCMSubPosicaoBO As NCMSubPosicaoBO = Nothing
        Dim objNCMSubPosicaoBP As NCMSubPosicaoBP
        Dim objNCMSubPosicaoBOChave As NCMSubPosicaoBP

        Try

            objNCMSubPosicaoBOChave = New NCMSubPosicaoBP(ServidorBDados, usuarioVO)
            objNCMSubPosicaoBP = New NCMSubPosicaoBP(LocalBDados, usuarioVO)
            objNCMSubPosicaoBO = New NCMSubPosicaoBO(LocalBDados)

            arrChave = SincronizacaoBO.DsChave.Split(";")
            strChave1 = arrChave(0)
            strChave2 = arrChave(1)
            strChave3 = arrChave(2)

            ' A Nothing result skips the local save but still counts as success.
            objNCMSubPosicaoBO = objNCMSubPosicaoBOChave._obter(strChave1, strChave2, strChave3)

            If Not (objNCMSubPosicaoBO Is Nothing) Then
                objNCMSubPosicaoBO.IcSincronizando = True
                objNCMSubPosicaoBO.DefinirBDados(LocalBDados)
                objNCMSubPosicaoBO._salvar()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela NCMSubPosicao", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Matched connection messages propagate to the caller; every other failure becomes
            ' False after being reported and logged.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Copies one NCMSubPosicaoCEST record using a four-part key; extra parts beyond the fourth are
    ''' ignored.
    ''' </summary>
    Private Function _receberNCMSubPosicaoCEST(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim arrChave As String()
        Dim strChave1, strChave2, strChave3, strChave4 As String
        Dim objNCMSubPosicaoCESTBO As NCMSubPosicaoCESTBO = Nothing
        Dim objNCMSubPosicaoCESTBP As NCMSubPosicaoCESTBP
        Dim objNCMSubPosicaoCESTBOChave As NCMSubPosicaoCESTBP

        Try

            objNCMSubPosicaoCESTBOChave = New NCMSubPosicaoCESTBP(ServidorBDados, usuarioVO)
            objNCMSubPosicaoCESTBP = New NCMSubPosicaoCESTBP(LocalBDados, usuarioVO)
            objNCMSubPosicaoCESTBO = New NCMSubPosicaoCESTBO(LocalBDados)

            arrChave = SincronizacaoBO.DsChave.Split(";")
            strChave1 = arrChave(0)
            strChave2 = arrChave(1)
            strChave3 = arrChave(2)
            strChave4 = arrChave(3)

            objNCMSubPosicaoCESTBO = objNCMSubPosicaoCESTBOChave._obter(strChave1, strChave2, strChave3, strChave4)

            If Not (objNCMSubPosicaoCESTBO Is Nothing) Then
                objNCMSubPosicaoCESTBO.IcSincronizando = True
                objNCMSubPosicaoCESTBO.DefinirBDados(LocalBDados)
                objNCMSubPosicaoCESTBO._salvar()
            End If

            ' Removes the server entry only after the local write has finished.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela NCMSubPosicaoCEST", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Copies one NegociacaoDePreco record using a two-part key, with the same flow as the NCM
    ''' functions above.
    ''' </summary>
    Private Function _receberNegociacaoDePreco(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim arrChave As String()
        Dim strChave1, strChave2 As String
        Dim objNegociacaoDePrecoBO As NegociacaoDePrecoBO = Nothing
        Dim objNegociacaoDePrecoBP As NegociacaoDePrecoBP
        Dim objNegociacaoDePrecoBOChave As NegociacaoDePrecoBP

        Try

            objNegociacaoDePrecoBOChave = New NegociacaoDePrecoBP(ServidorBDados, usuarioVO)
            objNegociacaoDePrecoBP = New NegociacaoDePrecoBP(LocalBDados, usuarioVO)
            objNegociacaoDePrecoBO = New NegociacaoDePrecoBO(LocalBDados)

            arrChave = SincronizacaoBO.DsChave.Split(";")
            strChave1 = arrChave(0)
            strChave2 = arrChave(1)

            objNegociacaoDePrecoBO = objNegociacaoDePrecoBOChave._obter(strChave1, strChave2)

            If Not (objNegociacaoDePrecoBO Is Nothing) Then
                objNegociacaoDePrecoBO.IcSincronizando = True
                objNegociacaoDePrecoBO.DefinirBDados(LocalBDados)
                objNegociacaoDePrecoBO._salvar()
            End If

            ' If _salvar throws, this line is never reached and the entry stays pending on the
            ' server.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela NegociacaoDePreco", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Only the two connection messages are rethrown; everything else returns False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Copies one NegociacaoDePrecoProduto record using a three-part key; "1;2;3" passes "1", "2"
    ''' and "3" to _obter in that order.
    ''' </summary>
    Private Function _receberNegociacaoDePrecoProduto(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim arrChave As String()
        Dim strChave1, strChave2, strChave3 As String
        Dim objNegociacaoDePrecoProdutoBO As NegociacaoDePrecoProdutoBO = Nothing
        Dim objNegociacaoDePrecoProdutoBP As NegociacaoDePrecoProdutoBP
        Dim objNegociacaoDePrecoProdutoBOChave As NegociacaoDePrecoProdutoBP

        Try

            objNegociacaoDePrecoProdutoBOChave = New NegociacaoDePrecoProdutoBP(ServidorBDados, usuarioVO)
            objNegociacaoDePrecoProdutoBP = New NegociacaoDePrecoProdutoBP(LocalBDados, usuarioVO)
            objNegociacaoDePrecoProdutoBO = New NegociacaoDePrecoProdutoBO(LocalBDados)

            arrChave = SincronizacaoBO.DsChave.Split(";")
            strChave1 = arrChave(0)
            strChave2 = arrChave(1)
            strChave3 = arrChave(2)

            objNegociacaoDePrecoProdutoBO = objNegociacaoDePrecoProdutoBOChave._obter(strChave1, strChave2, strChave3)

            If Not (objNegociacaoDePrecoProdutoBO Is Nothing) Then
                objNegociacaoDePrecoProdutoBO.IcSincronizando = True
                objNegociacaoDePrecoProdutoBO.DefinirBDados(LocalBDados)
                ' Saved locally with IcSincronizando set, exactly like the other tables.
                objNegociacaoDePrecoProdutoBO._salvar()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela NegociacaoDePrecoProduto", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Same rule as above: connection loss is rethrown, and any other error is reported,
            ' logged and returned as False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function

#End Region


End Class
