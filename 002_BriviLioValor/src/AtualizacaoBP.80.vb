' Applies deletions that arrive through synchronization to the local database, with one handler
' per table. Each handler takes a SincronizacaoBO whose DsChave holds the record's key fields
' joined by semicolons. It splits that key by position and looks the record up through the table's
' BP on LocalBDados. When the record is found, the handler binds it to the local database, reloads
' it, sets IcSincronizando and deletes it. The matching server synchronization entry is then
' removed through _excluirSincronizacaoServidor, whether or not a local record existed. On failure
' the handler raises Andamento, writes the error log and returns False instead of throwing.
Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP

#Region "Sincronização Local"


    ''' <summary>
    ''' Returns True once any local NCMSubItem row is deleted and the server entry is cleared, and
    ''' False after any exception is reported. QtTotalDeRegistro and QtRegistroProcessado are used
    ''' only to fill the Andamento event on the error path.
    ''' </summary>
    Private Function _excluirNCMSubItemLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ZNCMSubItemBP As New NCMSubItemBP(Me.LocalBDados, usuarioVO)
            Dim ZNCMSubItemBO As New NCMSubItemBO(Me.LocalBDados)
            ' DsChave must hold at least five fields in this order: NCM code, item, subitem, ECF
            ' model, ICMS taxation type. For example, "A;B;C;D;E" gives Partes(0)="A" through
            ' Partes(4)="E". A key with only four fields makes Partes(4) throw
            ' IndexOutOfRangeException, which the Catch turns into False. Extra trailing fields
            ' are ignored.
            Dim Partes() As String = SincronizacaoBO.DsChave().Split(";")
            Dim _NCMCodigo As String = Partes(0)
            Dim _Item As String = Partes(1)
            Dim _SubItem As String = Partes(2)
            Dim _ECFModeloCodigo As String = Partes(3)
            Dim _TipoTributacaoICMSCodigo As String = Partes(4)

            ' _obter returns Nothing when the row is not in the local database, and that case is
            ' not an error: the method skips the delete and still returns True.
            ZNCMSubItemBO = ZNCMSubItemBP._obter(_NCMCodigo, _Item, _SubItem, _ECFModeloCodigo, _TipoTributacaoICMSCodigo)

            If (Not ZNCMSubItemBO Is Nothing) Then
                ' The returned object is bound to LocalBDados again before the reload and delete,
                ' so both of them run against the local database.
                ZNCMSubItemBO.DefinirBDados(Me.LocalBDados)
                ZNCMSubItemBO._consultar()
                ' The flag is set after _consultar and just before _excluir, so the reload cannot
                ' overwrite it and it is in place when the deletion runs.
                ZNCMSubItemBO.IcSincronizando = True
                ZNCMSubItemBO._excluir()
            End If

            ' This runs both after a delete and when no row was found, so a row already missing
            ' locally still clears the server entry. If anything above throws, control jumps to
            ' the Catch, this call is skipped and the entry stays on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The error goes to Andamento listeners with the processed and total counts and the
            ' Erro status, and is also written to the text log under "Sincronizacao", before False
            ' is returned.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela NCMSubItem", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles NCMPosicaoCEST deletions with the same lookup, reload, flag, delete and server
    ''' cleanup sequence, and returns True or False in the same way.
    ''' </summary>
    Private Function _excluirNCMPosicaoCESTLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ZNCMPosicaoCESTBP As New NCMPosicaoCESTBP(Me.LocalBDados, usuarioVO)
            Dim ZNCMPosicaoCESTBO As New NCMPosicaoCESTBO(Me.LocalBDados)
            ' The key needs three fields: CEST, NCM position code, NCM subitem item. CEST comes
            ' first here, unlike the NCMSubItem key, so whatever builds DsChave must use this
            ' exact order for this table.
            Dim Partes() As String = SincronizacaoBO.DsChave().Split(";")
            Dim _NCMCEST As String = Partes(0)
            Dim _NCMPosicaoCodigo As String = Partes(1)
            Dim _NCMSubItemItem As String = Partes(2)

            ' A missing row yields Nothing, and the code goes straight to the server cleanup.
            ZNCMPosicaoCESTBO = ZNCMPosicaoCESTBP._obter(_NCMCEST, _NCMPosicaoCodigo, _NCMSubItemItem)

            If (Not ZNCMPosicaoCESTBO Is Nothing) Then
                ZNCMPosicaoCESTBO.DefinirBDados(Me.LocalBDados)
                ZNCMPosicaoCESTBO._consultar()
                ZNCMPosicaoCESTBO.IcSincronizando = True
                ZNCMPosicaoCESTBO._excluir()
            End If

            ' The server entry is removed whether or not a local row existed.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela NCMPosicaoCEST", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles NCMPosicao deletions. The key has two fields: NCM code, then item.
    ''' </summary>
    Private Function _excluirNCMPosicaoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ZNCMPosicaoBP As New NCMPosicaoBP(Me.LocalBDados, usuarioVO)
            Dim ZNCMPosicaoBO As New NCMPosicaoBO(Me.LocalBDados)
            ' For example, "0101;02" gives _NCMCodigo "0101" and _Item "02". A key with no
            ' semicolon gives a one-element array, so Partes(1) throws and the method returns
            ' False without touching the server entry.
            Dim Partes() As String = SincronizacaoBO.DsChave().Split(";")
            Dim _NCMCodigo As String = Partes(0)
            Dim _Item As String = Partes(1)

            ZNCMPosicaoBO = ZNCMPosicaoBP._obter(_NCMCodigo, _Item)

            If (Not ZNCMPosicaoBO Is Nothing) Then
                ZNCMPosicaoBO.DefinirBDados(Me.LocalBDados)
                ZNCMPosicaoBO._consultar()
                ' As in the other handlers, the flag is set after the reload and before the
                ' delete.
                ZNCMPosicaoBO.IcSincronizando = True
                ZNCMPosicaoBO._excluir()
            End If

            ' This is skipped only when an exception occurs earlier in the Try.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela NCMPosicao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Handles NCMItemCEST deletions. The key needs five fields: CEST, NCM code, item, subitem,
    ''' CEST item.
    ''' </summary>
    Private Function _excluirNCMItemCESTLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ZNCMItemCESTBP As New NCMItemCESTBP(Me.LocalBDados, usuarioVO)
            Dim ZNCMItemCESTBO As New NCMItemCESTBO(Me.LocalBDados)
            ' CEST leads this key, while the NCMItem key below starts with the NCM code. Swapping
            ' the two layouts would pass the wrong values to _obter rather than raise an error.
            Dim Partes() As String = SincronizacaoBO.DsChave().Split(";")
            Dim _CEST As String = Partes(0)
            Dim _NCMCodigo As String = Partes(1)
            Dim _Item As String = Partes(2)
            Dim _SubItem As String = Partes(3)
            Dim _CESTItem As String = Partes(4)

            ' All five parts are passed as text, with no trimming or validation here, so stray
            ' spaces around a semicolon become part of the lookup values.
            ZNCMItemCESTBO = ZNCMItemCESTBP._obter(_CEST, _NCMCodigo, _Item, _SubItem, _CESTItem)

            If (Not ZNCMItemCESTBO Is Nothing) Then
                ZNCMItemCESTBO.DefinirBDados(Me.LocalBDados)
                ZNCMItemCESTBO._consultar()
                ZNCMItemCESTBO.IcSincronizando = True
                ZNCMItemCESTBO._excluir()
            End If

            ' The server entry is cleared after a successful delete and also when no row matched.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela NCMItemCEST", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles NCMItem deletions. The key needs four fields: NCM code, item, subitem, CEST item.
    ''' </summary>
    Private Function _excluirNCMItemLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ZNCMItemBP As New NCMItemBP(Me.LocalBDados, usuarioVO)
            Dim ZNCMItemBO As New NCMItemBO(Me.LocalBDados)
            ' For example, "0101;01;001;9" fills the four variables in that order. A shorter key
            ' throws on the missing index and is reported through Andamento as a failure.
            Dim Partes() As String = SincronizacaoBO.DsChave().Split(";")
            Dim _NCMCodigo As String = Partes(0)
            Dim _Item As String = Partes(1)
            Dim _SubItem As String = Partes(2)
            Dim _CESTItem As String = Partes(3)

            ZNCMItemBO = ZNCMItemBP._obter(_NCMCodigo, _Item, _SubItem, _CESTItem)

            If (Not ZNCMItemBO Is Nothing) Then
                ZNCMItemBO.DefinirBDados(Me.LocalBDados)
                ZNCMItemBO._consultar()
                ZNCMItemBO.IcSincronizando = True
                ' _excluir runs only on the object _obter returned, after it has been reloaded on
                ' the local database.
                ZNCMItemBO._excluir()
            End If

            ' A failure inside _excluir skips this call, leaving the server entry in place.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela NCMItem", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Handles NCMCapituloCEST deletions. The key has two fields: CEST, then NCM chapter.
    ''' </summary>
    Private Function _excluirNCMCapituloCESTLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ZNCMCapituloCESTBP As New NCMCapituloCESTBP(Me.LocalBDados, usuarioVO)
            Dim ZNCMCapituloCESTBO As New NCMCapituloCESTBO(Me.LocalBDados)
            ' The field order is the reverse of what the NCMCapitulo key alone would suggest: CEST
            ' is Partes(0) and the chapter is Partes(1).
            Dim Partes() As String = SincronizacaoBO.DsChave().Split(";")
            Dim _CEST As String = Partes(0)
            Dim _NCMCapitulo As String = Partes(1)

            ZNCMCapituloCESTBO = ZNCMCapituloCESTBP._obter(_CEST, _NCMCapitulo)

            If (Not ZNCMCapituloCESTBO Is Nothing) Then
                ZNCMCapituloCESTBO.DefinirBDados(Me.LocalBDados)
                ZNCMCapituloCESTBO._consultar()
                ZNCMCapituloCESTBO.IcSincronizando = True
                ' The deletion runs only when the lookup found the row.
                ZNCMCapituloCESTBO._excluir()
            End If

            ' Cleared regardless of whether a local row existed.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela NCMCapituloCEST", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles NCMCapitulo deletions, keyed by the chapter alone.
    ''' </summary>
    Private Function _excluirNCMCapituloLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ZNCMCapituloBP As New NCMCapituloBP(Me.LocalBDados, usuarioVO)
            Dim ZNCMCapituloBO As New NCMCapituloBO(Me.LocalBDados)
            ' A single-field key needs no semicolon: Split returns the whole text as Partes(0). An
            ' empty DsChave gives one empty string, which is passed to _obter as is. A Nothing key
            ' throws NullReferenceException, and the Catch reports it and returns False.
            Dim Partes() As String = SincronizacaoBO.DsChave().Split(";")
            Dim _NCMCapitulo As String = Partes(0)

            ZNCMCapituloBO = ZNCMCapituloBP._obter(_NCMCapitulo)

            If (Not ZNCMCapituloBO Is Nothing) Then
                ZNCMCapituloBO.DefinirBDados(Me.LocalBDados)
                ZNCMCapituloBO._consultar()
                ZNCMCapituloBO.IcSincronizando = True
                ZNCMCapituloBO._excluir()
            End If

            ' The server entry is removed even when the chapter was not found locally.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela NCMCapitulo", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Handles NaturezaProduto deletions, keyed by the nature code alone. Only Partes(0) is read,
    ''' so any extra fields after a semicolon are ignored.
    ''' </summary>
    Private Function _excluirNaturezaProdutoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ZNaturezaProdutoBP As New NaturezaProdutoBP(Me.LocalBDados, usuarioVO)
            Dim ZNaturezaProdutoBO As New NaturezaProdutoBO(Me.LocalBDados)
            Dim Partes() As String = SincronizacaoBO.DsChave().Split(";")
            Dim _NaturezaProdutoCodigo As String = Partes(0)

            ZNaturezaProdutoBO = ZNaturezaProdutoBP._obter(_NaturezaProdutoCodigo)

            ' When no row matches, the delete is skipped and the method still returns True.
            If (Not ZNaturezaProdutoBO Is Nothing) Then
                ZNaturezaProdutoBO.DefinirBDados(Me.LocalBDados)
                ZNaturezaProdutoBO._consultar()
                ZNaturezaProdutoBO.IcSincronizando = True
                ZNaturezaProdutoBO._excluir()
            End If

            ' Same cleanup as the other handlers: reached after a delete or a miss, skipped on
            ' exception.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela NaturezaProduto", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Handles MovimentoDiarioRecebivelCartao deletions. The key needs four fields: card
    ''' modality/operator/company code, company code, branch code, day.
    ''' </summary>
    Private Function _excluirMovimentoDiarioRecebivelCartaoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ZMovimentoDiarioRecebivelCartaoBP As New MovimentoDiarioRecebivelCartaoBP(Me.LocalBDados, usuarioVO)
            Dim ZMovimentoDiarioRecebivelCartaoBO As New MovimentoDiarioRecebivelCartaoBO(Me.LocalBDados)
            ' The day stays as the text found in the key, with no date parsing here. For example,
            ' in "1;2;3;D" the day passed to _obter is exactly "D".
            Dim Partes() As String = SincronizacaoBO.DsChave().Split(";")
            Dim _ModalidadeCartaoOperadoraEmpresaCodigo As String = Partes(0)
            Dim _EmpresaCodigo As String = Partes(1)
            Dim _EmpresaFilialCodigo As String = Partes(2)
            Dim _Dia As String = Partes(3)

            ' _obter receives all four parts in key order. A key with fewer than four fields fails
            ' at Partes(3) before this lookup runs.
            ZMovimentoDiarioRecebivelCartaoBO = ZMovimentoDiarioRecebivelCartaoBP._obter(_ModalidadeCartaoOperadoraEmpresaCodigo, _EmpresaCodigo, _EmpresaFilialCodigo, _Dia)

            If (Not ZMovimentoDiarioRecebivelCartaoBO Is Nothing) Then
                ZMovimentoDiarioRecebivelCartaoBO.DefinirBDados(Me.LocalBDados)
                ZMovimentoDiarioRecebivelCartaoBO._consultar()
                ZMovimentoDiarioRecebivelCartaoBO.IcSincronizando = True
                ZMovimentoDiarioRecebivelCartaoBO._excluir()
            End If

            ' The server entry is removed only when every step above succeeded.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela MovimentoDiarioRecebivelCartao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Handles Motorista deletions, keyed by the driver code alone.
    ''' </summary>
    Private Function _excluirMotoristaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ZMotoristaBP As New MotoristaBP(Me.LocalBDados, usuarioVO)
            Dim ZMotoristaBO As New MotoristaBO(Me.LocalBDados)
            Dim Partes() As String = SincronizacaoBO.DsChave().Split(";")
            Dim _MotoristaCodigo As String = Partes(0)

            ' A driver code absent from the local database returns Nothing and counts as success.
            ZMotoristaBO = ZMotoristaBP._obter(_MotoristaCodigo)

            If (Not ZMotoristaBO Is Nothing) Then
                ZMotoristaBO.DefinirBDados(Me.LocalBDados)
                ZMotoristaBO._consultar()
                ZMotoristaBO.IcSincronizando = True
                ZMotoristaBO._excluir()
            End If

            ' Clears the server entry for this synchronization item.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Motorista", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles ModoAutorizacaoRecebimento deletions, keyed by the mode code alone.
    ''' </summary>
    Private Function _excluirModoAutorizacaoRecebimentoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ZModoAutorizacaoRecebimentoBP As New ModoAutorizacaoRecebimentoBP(Me.LocalBDados, usuarioVO)
            Dim ZModoAutorizacaoRecebimentoBO As New ModoAutorizacaoRecebimentoBO(Me.LocalBDados)
            Dim Partes() As String = SincronizacaoBO.DsChave().Split(";")
            Dim _ModoAutorizacaoRecebimentoCodigo As String = Partes(0)

            ZModoAutorizacaoRecebimentoBO = ZModoAutorizacaoRecebimentoBP._obter(_ModoAutorizacaoRecebimentoCodigo)

            If (Not ZModoAutorizacaoRecebimentoBO Is Nothing) Then
                ZModoAutorizacaoRecebimentoBO.DefinirBDados(Me.LocalBDados)
                ZModoAutorizacaoRecebimentoBO._consultar()
                ZModoAutorizacaoRecebimentoBO.IcSincronizando = True
                ' This deletion runs on the local database because the object was rebound just
                ' above.
                ZModoAutorizacaoRecebimentoBO._excluir()
            End If

            ' Reached after a delete or a miss, and skipped if an exception was thrown.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ModoAutorizacaoRecebimento", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles ModeloMedidorDeTanque deletions, keyed by _MedidorModeloCodigo in Partes(0).
    ''' </summary>
    Private Function _excluirModeloMedidorDeTanqueLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ZModeloMedidorDeTanqueBP As New ModeloMedidorDeTanqueBP(Me.LocalBDados, usuarioVO)
            Dim ZModeloMedidorDeTanqueBO As New ModeloMedidorDeTanqueBO(Me.LocalBDados)
            Dim Partes() As String = SincronizacaoBO.DsChave().Split(";")
            Dim _MedidorModeloCodigo As String = Partes(0)

            ZModeloMedidorDeTanqueBO = ZModeloMedidorDeTanqueBP._obter(_MedidorModeloCodigo)

            If (Not ZModeloMedidorDeTanqueBO Is Nothing) Then
                ZModeloMedidorDeTanqueBO.DefinirBDados(Me.LocalBDados)
                ZModeloMedidorDeTanqueBO._consultar()
                ZModeloMedidorDeTanqueBO.IcSincronizando = True
                ' Runs only when the model exists locally.
                ZModeloMedidorDeTanqueBO._excluir()
            End If

            ' Clears the server entry for this synchronization item.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ModeloMedidorDeTanque", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Handles ModeloECF deletions, keyed by the ECF model code alone.
    ''' </summary>
    Private Function _excluirModeloECFLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ZModeloECFBP As New ModeloECFBP(Me.LocalBDados, usuarioVO)
            Dim ZModeloECFBO As New ModeloECFBO(Me.LocalBDados)
            Dim Partes() As String = SincronizacaoBO.DsChave().Split(";")
            Dim _ModeloECFCodigo As String = Partes(0)

            ZModeloECFBO = ZModeloECFBP._obter(_ModeloECFCodigo)

            If (Not ZModeloECFBO Is Nothing) Then
                ZModeloECFBO.DefinirBDados(Me.LocalBDados)
                ZModeloECFBO._consultar()
                ZModeloECFBO.IcSincronizando = True
                ' The delete runs with IcSincronizando already set on the reloaded object.
                ZModeloECFBO._excluir()
            End If

            ' The server entry is removed even when no local model matched.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ModeloECF", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Handles ModeloBomba deletions. Its single key field is read into _MedidorModelo and passed
    ''' unchanged to _obter.
    ''' </summary>
    Private Function _excluirModeloBombaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ZModeloBombaBP As New ModeloBombaBP(Me.LocalBDados, usuarioVO)
            Dim ZModeloBombaBO As New ModeloBombaBO(Me.LocalBDados)
            Dim Partes() As String = SincronizacaoBO.DsChave().Split(";")
            Dim _MedidorModelo As String = Partes(0)

            ZModeloBombaBO = ZModeloBombaBP._obter(_MedidorModelo)

            If (Not ZModeloBombaBO Is Nothing) Then
                ZModeloBombaBO.DefinirBDados(Me.LocalBDados)
                ZModeloBombaBO._consultar()
                ZModeloBombaBO.IcSincronizando = True
                ' The deletion runs only after the lookup, the rebind to LocalBDados and the
                ' reload have all succeeded.
                ZModeloBombaBO._excluir()
            End If

            ' Like every handler here, this clears the server entry unless an exception occurred
            ' earlier in the Try.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The table name in this message identifies which handler failed, both in the
            ' Andamento event and in the text log.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ModeloBomba", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

#End Region


End Class
