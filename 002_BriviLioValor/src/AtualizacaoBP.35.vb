' Sends locally stored rows to the server database, one private function per table, each driven by
' a pending synchronization entry whose DsChave holds the row's key parts joined by semicolons.
' Every function opens a business-process object on the local connection and another on the server
' connection. It reads the row locally by the key parts, flags it as synchronizing, rebinds it to
' the server connection and saves it there, then deletes the pending entry from the local
' database. On any error it raises Andamento at the error level, writes a text log entry and
' returns False. It rethrows instead when the message reports a closed connection or one reset by
' the remote host. The two count parameters are only passed through to the progress event.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization
Imports System.ServiceModel
Imports System.ServiceModel.Description


Partial Public Class AtualizacaoBP

#Region "Enviar para o Servidor "
    ''' <summary>
    ''' Key layout is company;note model;EDI adjustment, so DsChave "1;55;7" reads the local row
    ''' with "1", "55" and "7". Returns True when the entry was handled, even if the row no longer
    ''' exists locally, and False after a non-connection error.
    ''' </summary>
    Private Function _enviarAjusteEDI(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim AjusteEDIBO As AjusteEDIBO = Nothing
        Try
            ' Both objects share the same user; only the connection differs, and that decides
            ' which database each one reads from or writes to.
            Dim AjusteEDIBPLocal As New AjusteEDIBP(Me.LocalBDados, Me.usuarioVO)
            Dim AjusteEDIBPServidor As New AjusteEDIBP(Me.ServidorBDados, Me.usuarioVO)

            AjusteEDIBO = New AjusteEDIBO(AjusteEDIBPServidor.BDados)
            ' Empty parts are kept, so "1;;7" passes an empty model. A key with fewer than three
            ' parts throws IndexOutOfRangeException, which lands in the Catch and returns False.
            ' Extra parts are ignored.
            Dim dsChaveSplit As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = dsChaveSplit(0)
            Dim idModeloNota As String = dsChaveSplit(1)
            Dim idAjusteEDI As String = dsChaveSplit(2)
            AjusteEDIBO = AjusteEDIBPLocal._obter(IdEmpresa, idModeloNota, idAjusteEDI)

            ' If the local row was deleted after the entry was recorded, nothing is saved, but the
            ' entry is still removed below and the call counts as a success.
            If Not (AjusteEDIBO Is Nothing) Then
                ' The flag is set on the object before the save runs, so _salvar sees it set for
                ' this server write.
                AjusteEDIBO.IcSincronizando = True
                ' The object was loaded from the local database, so it is rebound to the server
                ' connection first; without this, _salvar would write back to the local database.
                AjusteEDIBO.DefinirBDados(AjusteEDIBPServidor.BDados)
                Call AjusteEDIBO._salvar()
            End If

            ' This is reached only after a successful save (or a missing row). If _salvar throws,
            ' the entry stays in the local table and is sent again on a later run.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The processed and total counts are passed through unchanged so the listener can
            ' place the error in its progress display; the table name in the text tells which
            ' function failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela AjusteEDI", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.aperr, QtTotalDeRegistro)
            ' The error is logged before the decision to rethrow, so connection failures are
            ' recorded as well.
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' The match is on the exact message text, so a message worded differently for the same
            ' network fault does not match and falls through to return False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            ' False leaves the pending entry in place, so the caller can go on to the next entry
            ' while this row waits for a later run.
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Key layout is company;warehouse code, so "3;ALM01" reads company "3", warehouse "ALM01" from
    ''' the local database.
    ''' </summary>
    Private Function _enviarAlmoxarifado(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim AlmoxarifadoBO As AlmoxarifadoBO = Nothing
        Try
            Dim AlmoxarifadoBPLocal As New AlmoxarifadoBP(Me.LocalBDados, Me.usuarioVO)
            Dim AlmoxarifadoBPServidor As New AlmoxarifadoBP(Me.ServidorBDados, Me.usuarioVO)

            AlmoxarifadoBO = New AlmoxarifadoBO(AlmoxarifadoBPServidor.BDados)
            ' A key without a semicolon yields a single part, so reading part 1 throws and the
            ' function returns False with the entry kept.
            Dim dsChaveSplit As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = dsChaveSplit(0)
            Dim CdAlmoxarifado As String = dsChaveSplit(1)
            AlmoxarifadoBO = AlmoxarifadoBPLocal._obter(IdEmpresa, CdAlmoxarifado)

            ' A Nothing result means the local row is gone; the entry is still cleared.
            If Not (AlmoxarifadoBO Is Nothing) Then
                AlmoxarifadoBO.IcSincronizando = True
                ' After this line the object's reads and writes go to the server, not to the local
                ' database it came from.
                AlmoxarifadoBO.DefinirBDados(AlmoxarifadoBPServidor.BDados)
                Call AlmoxarifadoBO._salvar()
            End If

            ' Deleting the entry comes after the save so that a failed save never loses the
            ' pending change.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Almoxarifado", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.aperr, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Only these two connection failures stop the caller; a constraint or data error is
            ' reported and skipped.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try

    End Function
    ''' <summary>
    ''' Key layout is company;closing date. The date stays as the text stored in the key, for
    ''' example "2;20240131", and is passed to _obter without parsing here.
    ''' </summary>
    Private Function _enviarAndamentoFechamentoDiario(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim AndamentoFechamentoDiarioBO As AndamentoFechamentoDiarioBO = Nothing
        Try
            Dim AndamentoFechamentoDiarioBPLocal As New AndamentoFechamentoDiarioBP(Me.LocalBDados, Me.usuarioVO)
            Dim AndamentoFechamentoDiarioBPServidor As New AndamentoFechamentoDiarioBP(Me.ServidorBDados, Me.usuarioVO)

            AndamentoFechamentoDiarioBO = New AndamentoFechamentoDiarioBO(AndamentoFechamentoDiarioBPServidor.BDados)
            ' The date part is not validated here, so a badly formed date only fails inside
            ' _obter, which is then handled by the Catch like any other error.
            Dim dsChaveSplit As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = dsChaveSplit(0)
            Dim DtFechamento As String = dsChaveSplit(1)
            AndamentoFechamentoDiarioBO = AndamentoFechamentoDiarioBPLocal._obter(IdEmpresa, DtFechamento)

            ' When the local closing-progress row is missing, the pending entry is cleared without
            ' touching the server.
            If Not (AndamentoFechamentoDiarioBO Is Nothing) Then
                AndamentoFechamentoDiarioBO.IcSincronizando = True
                AndamentoFechamentoDiarioBO.DefinirBDados(AndamentoFechamentoDiarioBPServidor.BDados)
                Call AndamentoFechamentoDiarioBO._salvar()
            End If

            ' Removing the entry is what stops the same row from being sent again.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela AndamentoFechamentoDiario", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.aperr, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Rethrowing here ends this call without returning a value; the progress event and log
            ' line have already been produced.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try

    End Function
    ''' <summary>
    ''' Key layout is company;apportionment number;reference code, for example "1;10;012024" giving
    ''' three separate arguments to _obter.
    ''' </summary>
    Private Function _enviarApuracaoCofins(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim ApuracaoCofinsBO As ApuracaoCofinsBO = Nothing
        Try
            Dim ApuracaoCofinsBPLocal As New ApuracaoCofinsBP(Me.LocalBDados, Me.usuarioVO)
            Dim ApuracaoCofinsBPServidor As New ApuracaoCofinsBP(Me.ServidorBDados, Me.usuarioVO)

            ApuracaoCofinsBO = New ApuracaoCofinsBO(ApuracaoCofinsBPServidor.BDados)
            ' The three parts are taken by position, so the order in DsChave must match the order
            ' _obter expects.
            Dim dsChaveSplit As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = dsChaveSplit(0)
            Dim NrApuracao As String = dsChaveSplit(1)
            Dim CdReferencia As String = dsChaveSplit(2)
            ApuracaoCofinsBO = ApuracaoCofinsBPLocal._obter(IdEmpresa, NrApuracao, CdReferencia)

            ' Only an existing local row is pushed; the reference code is not checked against the
            ' server before saving.
            If Not (ApuracaoCofinsBO Is Nothing) Then
                ApuracaoCofinsBO.IcSincronizando = True
                ApuracaoCofinsBO.DefinirBDados(ApuracaoCofinsBPServidor.BDados)
                Call ApuracaoCofinsBO._salvar()
            End If

            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ApuracaoCofins", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.aperr, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Any other error returns False and the loop that called this function is left to
            ' continue.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try

    End Function
    ''' <summary>
    ''' Same three-part key as ApuracaoCofins: company;apportionment number;reference code.
    ''' </summary>
    Private Function _enviarApuracaoPIS(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim ApuracaoPISBO As ApuracaoPISBO = Nothing
        Try
            Dim ApuracaoPISBPLocal As New ApuracaoPISBP(Me.LocalBDados, Me.usuarioVO)
            Dim ApuracaoPISBPServidor As New ApuracaoPISBP(Me.ServidorBDados, Me.usuarioVO)

            ApuracaoPISBO = New ApuracaoPISBO(ApuracaoPISBPServidor.BDados)
            ' A key such as "1;10" has no third part, so reading index 2 throws and the entry is
            ' kept with False returned.
            Dim dsChaveSplit As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = dsChaveSplit(0)
            Dim NrApuracao As String = dsChaveSplit(1)
            Dim CdReferencia As String = dsChaveSplit(2)
            ApuracaoPISBO = ApuracaoPISBPLocal._obter(IdEmpresa, NrApuracao, CdReferencia)

            If Not (ApuracaoPISBO Is Nothing) Then
                ApuracaoPISBO.IcSincronizando = True
                ' Rebinding precedes the save so the PIS row is written on the server connection.
                ApuracaoPISBO.DefinirBDados(ApuracaoPISBPServidor.BDados)
                Call ApuracaoPISBO._salvar()
            End If

            ' Reached for both the saved and the missing-row cases, so both count as handled.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ApuracaoPIS", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.aperr, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try

    End Function
    ''' <summary>
    ''' Key layout is company;file id, for example "1;500".
    ''' </summary>
    Private Function _enviarArquivoCNAB240(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim ArquivoCNAB240BO As ArquivoCNAB240BO = Nothing
        Try
            Dim ArquivoCNAB240BPLocal As New ArquivoCNAB240BP(Me.LocalBDados, Me.usuarioVO)
            Dim ArquivoCNAB240BPServidor As New ArquivoCNAB240BP(Me.ServidorBDados, Me.usuarioVO)

            ArquivoCNAB240BO = New ArquivoCNAB240BO(ArquivoCNAB240BPServidor.BDados)
            Dim dsChaveSplit As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = dsChaveSplit(0)
            Dim IdArquivoCNAB240 As String = dsChaveSplit(1)
            ' The row is read through the local object; the server object is used only for its
            ' connection.
            ArquivoCNAB240BO = ArquivoCNAB240BPLocal._obter(IdEmpresa, IdArquivoCNAB240)

            If Not (ArquivoCNAB240BO Is Nothing) Then
                ArquivoCNAB240BO.IcSincronizando = True
                ArquivoCNAB240BO.DefinirBDados(ArquivoCNAB240BPServidor.BDados)
                ' The save runs on the server connection set just above.
                Call ArquivoCNAB240BO._salvar()
            End If

            ' Once the save has gone through, the entry is no longer needed locally.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ArquivoCNAB240", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.aperr, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Network faults are rethrown so the caller stops instead of failing every remaining
            ' entry one by one.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try

    End Function
    ''' <summary>
    ''' This key has one part only, the activity id, so "1234" reads activity "1234" and no company
    ''' part is involved.
    ''' </summary>
    Private Function _enviarAtividadeEconomica(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim AtividadeEconomicaBO As AtividadeEconomicaBO = Nothing
        Try
            Dim AtividadeEconomicaBPLocal As New AtividadeEconomicaBP(Me.LocalBDados, Me.usuarioVO)
            Dim AtividadeEconomicaBPServidor As New AtividadeEconomicaBP(Me.ServidorBDados, Me.usuarioVO)

            AtividadeEconomicaBO = New AtividadeEconomicaBO(AtividadeEconomicaBPServidor.BDados)
            ' A key holding extra parts, such as "1234;9", still uses only "1234".
            Dim dsChaveSplit As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdAtividadeEconomica As String = dsChaveSplit(0)
            AtividadeEconomicaBO = AtividadeEconomicaBPLocal._obter(IdAtividadeEconomica)

            ' A missing local activity is skipped and its entry is removed anyway.
            If Not (AtividadeEconomicaBO Is Nothing) Then
                AtividadeEconomicaBO.IcSincronizando = True
                AtividadeEconomicaBO.DefinirBDados(AtividadeEconomicaBPServidor.BDados)
                Call AtividadeEconomicaBO._salvar()
            End If

            ' The entry id, not the row key, identifies what to delete.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela AtividadeEconomica", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.aperr, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try

    End Function
    ''' <summary>
    ''' Single-part key: the neighbourhood id alone, with no company part.
    ''' </summary>
    Private Function _enviarBairro(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim BairroBO As BairroBO = Nothing
        Try
            Dim BairroBPLocal As New BairroBP(Me.LocalBDados, Me.usuarioVO)
            Dim BairroBPServidor As New BairroBP(Me.ServidorBDados, Me.usuarioVO)

            BairroBO = New BairroBO(BairroBPServidor.BDados)
            ' An empty DsChave still yields one empty part, so _obter is called with an empty id
            ' rather than failing on the index.
            Dim dsChaveSplit As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdBairro As String = dsChaveSplit(0)
            BairroBO = BairroBPLocal._obter(IdBairro)

            ' Nothing from _obter means no row to send.
            If Not (BairroBO Is Nothing) Then
                BairroBO.IcSincronizando = True
                BairroBO.DefinirBDados(BairroBPServidor.BDados)
                Call BairroBO._salvar()
            End If

            ' The entry is cleared even when nothing was sent.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Bairro", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.aperr, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try

    End Function
    ''' <summary>
    ''' Key layout is company;write-off id, for example "4;88".
    ''' </summary>
    Private Function _enviarBaixaRecebivelCartao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim BaixaRecebivelCartaoBO As BaixaRecebivelCartaoBO = Nothing
        Try
            Dim BaixaRecebivelCartaoBPLocal As New BaixaRecebivelCartaoBP(Me.LocalBDados, Me.usuarioVO)
            Dim BaixaRecebivelCartaoBPServidor As New BaixaRecebivelCartaoBP(Me.ServidorBDados, Me.usuarioVO)

            BaixaRecebivelCartaoBO = New BaixaRecebivelCartaoBO(BaixaRecebivelCartaoBPServidor.BDados)
            Dim dsChaveSplit As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = dsChaveSplit(0)
            Dim IdBaixaRecebivelCartao As String = dsChaveSplit(1)
            ' Lookup uses the local connection; an error from it is caught like any other failure
            ' and returns False.
            BaixaRecebivelCartaoBO = BaixaRecebivelCartaoBPLocal._obter(IdEmpresa, IdBaixaRecebivelCartao)

            If Not (BaixaRecebivelCartaoBO Is Nothing) Then
                BaixaRecebivelCartaoBO.IcSincronizando = True
                BaixaRecebivelCartaoBO.DefinirBDados(BaixaRecebivelCartaoBPServidor.BDados)
                ' Save runs against the server connection after the rebind.
                Call BaixaRecebivelCartaoBO._salvar()
            End If

            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela BaixaRecebivelCartao", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.aperr, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Only these two message texts cause a rethrow; every other failure returns False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try

    End Function
    ''' <summary>
    ''' Single-part key: the bank id only.
    ''' </summary>
    Private Function _enviarBanco(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim BancoBO As BancoBO = Nothing
        Try
            Dim BancoBPLocal As New BancoBP(Me.LocalBDados, Me.usuarioVO)
            Dim BancoBPServidor As New BancoBP(Me.ServidorBDados, Me.usuarioVO)

            BancoBO = New BancoBO(BancoBPServidor.BDados)
            Dim dsChaveSplit As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdBanco As String = dsChaveSplit(0)
            ' The bank is read by id without a company part, so each id maps to one local row.
            BancoBO = BancoBPLocal._obter(IdBanco)

            If Not (BancoBO Is Nothing) Then
                BancoBO.IcSincronizando = True
                BancoBO.DefinirBDados(BancoBPServidor.BDados)
                ' Write goes to the server after the rebind above.
                Call BancoBO._salvar()
            End If

            ' Clears the entry once the bank row has been handled.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Banco", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.aperr, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try

    End Function
    ''' <summary>
    ''' Key layout is company;card brand id, for example "1;3".
    ''' </summary>
    Private Function _enviarBandeiraCartao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim BandeiraCartaoBO As BandeiraCartaoBO = Nothing
        Try
            Dim BandeiraCartaoBPLocal As New BandeiraCartaoBP(Me.LocalBDados, Me.usuarioVO)
            Dim BandeiraCartaoBPServidor As New BandeiraCartaoBP(Me.ServidorBDados, Me.usuarioVO)

            BandeiraCartaoBO = New BandeiraCartaoBO(BandeiraCartaoBPServidor.BDados)
            Dim dsChaveSplit As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = dsChaveSplit(0)
            Dim IdBandeiraCartao As String = dsChaveSplit(1)
            ' Two-part lookup; a one-part key fails at index 1 and returns False.
            BandeiraCartaoBO = BandeiraCartaoBPLocal._obter(IdEmpresa, IdBandeiraCartao)

            If Not (BandeiraCartaoBO Is Nothing) Then
                BandeiraCartaoBO.IcSincronizando = True
                BandeiraCartaoBO.DefinirBDados(BandeiraCartaoBPServidor.BDados)
                ' Save runs with the synchronizing flag set and the server connection bound.
                Call BandeiraCartaoBO._salvar()
            End If

            ' Entry removal follows the save, so a failed save leaves the entry for retry.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela BandeiraCartao", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.aperr, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try

    End Function
    ''' <summary>
    ''' Key layout has four parts: company;EDI card configuration id;contract code;card brand id, so
    ''' "1;2;C10;5" passes "1", "2", "C10" and "5" in that order.
    ''' </summary>
    Private Function _enviarBandeiraCartaoContratoEDI(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim BandeiraCartaoContratoEDIBO As BandeiraCartaoContratoEDIBO = Nothing
        Try
            Dim BandeiraCartaoContratoEDIBPLocal As New BandeiraCartaoContratoEDIBP(Me.LocalBDados, Me.usuarioVO)
            Dim BandeiraCartaoContratoEDIBPServidor As New BandeiraCartaoContratoEDIBP(Me.ServidorBDados, Me.usuarioVO)

            BandeiraCartaoContratoEDIBO = New BandeiraCartaoContratoEDIBO(BandeiraCartaoContratoEDIBPServidor.BDados)
            ' Any key with fewer than four parts throws at the first missing index and the entry
            ' is kept.
            Dim dsChaveSplit As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = dsChaveSplit(0)
            Dim IdConfiguracaoEDICartao As String = dsChaveSplit(1)
            Dim CdContrato As String = dsChaveSplit(2)
            Dim IdBandeiraCartao As String = dsChaveSplit(3)
            ' All four parts are needed to find the local row; a mismatch in any one returns
            ' Nothing and the entry is cleared without a save.
            BandeiraCartaoContratoEDIBO = BandeiraCartaoContratoEDIBPLocal._obter(IdEmpresa, IdConfiguracaoEDICartao, CdContrato, IdBandeiraCartao)

            If Not (BandeiraCartaoContratoEDIBO Is Nothing) Then
                BandeiraCartaoContratoEDIBO.IcSincronizando = True
                BandeiraCartaoContratoEDIBO.DefinirBDados(BandeiraCartaoContratoEDIBPServidor.BDados)
                ' The row is written to the server only after the flag and the connection are set.
                Call BandeiraCartaoContratoEDIBO._salvar()
            End If

            ' Runs only when no exception was raised above.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela BandeiraCartaoContratoEDI", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.aperr, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' The same two connection messages end this call with a rethrow; anything else returns
            ' False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False
        End Try

    End Function
#End Region

End Class
