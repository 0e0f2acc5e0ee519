' Deletes rows on the server during synchronization, one row per SincronizacaoBO. Each function
' splits the entry's DsChave on semicolons into key parts and looks the row up on the server
' through the matching BP class. If the row is found, it is loaded, marked IcSincronizando and
' deleted. Whether or not a row was found, the local sync entry is then removed through
' _excluirSincronizacaoLocal using IdSincronizacao. Every function uses the class state
' ServidorBDados and usuarioVO, and every function handles failure the same way: it raises
' Andamento with Erro status, writes the exception to the text log and returns False instead of
' rethrowing.
Imports BriviLio.Valor.Comum
Imports System.ServiceModel
Imports System.Security.Cryptography
Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class AtualizacaoBP

#Region "Componentes"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Deletes on the server the MovimentoDiarioRecebivelCartao row named by a four-part key,
    ''' IdLocalMovimento;Lancamento;Sequencia;DtMovimento. For a key such as "7;310;2;&lt;date&gt;",
    ''' the first three parts become the Integers 7, 310 and 2, and the fourth goes through CDate. A
    ''' key with fewer than four parts makes Chave(3) throw IndexOutOfRangeException, which the
    ''' Catch turns into False.
    ''' </summary>
    Private Function _excluirMovimentoDiarioRecebivelCartaoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            ' The BP is built on ServidorBDados, so the lookup and the delete below run against
            ' the server database.
            Dim objMovimentoDiarioRecebivelCartaoBP As New MovimentoDiarioRecebivelCartaoBP(Me.ServidorBDados, usuarioVO)
            Dim objMovimentoDiarioRecebivelCartaoBO As New MovimentoDiarioRecebivelCartaoBO(objMovimentoDiarioRecebivelCartaoBP.BDados)
            ' Split gives one element per field and parts past the fourth are ignored. A DsChave
            ' of Nothing throws NullReferenceException here, which also ends in the Catch.
            Dim Chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdLocalMovimento As String = Chave(0)
            Dim Lancamento As String = Chave(1)
            Dim Sequencia As String = Chave(2)
            ' DtMovimento stays a string here. CDate below parses it with the current culture's
            ' date rules, so a key written in another date format may throw or give a different
            ' day.
            Dim DtMovimento As String = Chave(3)

            ' CInt rejects empty or non-numeric parts with InvalidCastException. It rounds
            ' fractional text to the nearest even integer, so "2.5" becomes 2 rather than failing.
            objMovimentoDiarioRecebivelCartaoBO = objMovimentoDiarioRecebivelCartaoBP._obter(CInt(IdLocalMovimento), CInt(Lancamento), CInt(Sequencia), CDate(DtMovimento))

            ' When _obter finds no row, the delete is skipped but the local sync entry is still
            ' removed below. A row already gone from the server therefore still counts as a
            ' success.
            If objMovimentoDiarioRecebivelCartaoBO IsNot Nothing Then
                ' The object returned by _obter is given the BP's BDados before _consultar and
                ' _excluir run on it.
                objMovimentoDiarioRecebivelCartaoBO.DefinirBDados(objMovimentoDiarioRecebivelCartaoBP.BDados)
                objMovimentoDiarioRecebivelCartaoBO._consultar()
                ' IcSincronizando is set after _consultar, so nothing _consultar assigns to the
                ' object can replace the value that _excluir then sees.
                objMovimentoDiarioRecebivelCartaoBO.IcSincronizando = True
                objMovimentoDiarioRecebivelCartaoBO._excluir()
            End If

            ' Reached only when nothing above threw, so a failed server delete leaves the local
            ' entry in place. If this call itself throws, the server row is already deleted, yet
            ' the function still returns False.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            ' The event takes the processed count first and the total last, the reverse of this
            ' function's parameter order. The message names the table, so the error can be traced
            ' to this function.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela MovimentoDiarioRecebivelCartao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' The exception is logged under "Sincronizacao" and then swallowed. The caller learns
            ' of the failure only through the False result and the event.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Single-part key: only Chave(0) is read, so "42" and "42;x" both target the Motorista row
    ''' with id 42.
    ''' </summary>
    Private Function _excluirMotoristaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim objMotoristaBP As New MotoristaBP(Me.ServidorBDados, usuarioVO)
            Dim objMotoristaBO As New MotoristaBO(objMotoristaBP.BDados)
            Dim Chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdMotorista As String = Chave(0)

            ' An empty key gives Chave(0) = "", which CInt rejects. The function then returns
            ' False, and the local entry stays.
            objMotoristaBO = objMotoristaBP._obter(CInt(IdMotorista))

            If objMotoristaBO IsNot Nothing Then
                objMotoristaBO.DefinirBDados(objMotoristaBP.BDados)
                objMotoristaBO._consultar()
                objMotoristaBO.IcSincronizando = True
                objMotoristaBO._excluir()
            End If

            ' The local entry goes only after the server step, so it is never removed while the
            ' server row might still exist because of an error above.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Motorista", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow as the Motorista function, with the single integer key
    ''' IdModoAutorizacaoRecebimento; a key of "3" looks up and deletes row 3.
    ''' </summary>
    Private Function _excluirModoAutorizacaoRecebimentoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim objModoAutorizacaoRecebimentoBP As New ModoAutorizacaoRecebimentoBP(Me.ServidorBDados, usuarioVO)
            Dim objModoAutorizacaoRecebimentoBO As New ModoAutorizacaoRecebimentoBO(objModoAutorizacaoRecebimentoBP.BDados)
            Dim Chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdModoAutorizacaoRecebimento As String = Chave(0)

            objModoAutorizacaoRecebimentoBO = objModoAutorizacaoRecebimentoBP._obter(CInt(IdModoAutorizacaoRecebimento))

            ' A missing row is not an error here: the function still returns True after clearing
            ' the local entry.
            If objModoAutorizacaoRecebimentoBO IsNot Nothing Then
                objModoAutorizacaoRecebimentoBO.DefinirBDados(objModoAutorizacaoRecebimentoBP.BDados)
                objModoAutorizacaoRecebimentoBO._consultar()
                objModoAutorizacaoRecebimentoBO.IcSincronizando = True
                objModoAutorizacaoRecebimentoBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ModoAutorizacaoRecebimento", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' The key is a single integer id. Text such as "4.5" is rounded by CInt to 4 rather than
    ''' rejected, so a malformed key can reach a different row.
    ''' </summary>
    Private Function _excluirModeloMedidorDeTanqueServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim objModeloMedidorDeTanqueBP As New ModeloMedidorDeTanqueBP(Me.ServidorBDados, usuarioVO)
            Dim objModeloMedidorDeTanqueBO As New ModeloMedidorDeTanqueBO(objModeloMedidorDeTanqueBP.BDados)
            Dim Chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdMModeloMedidorDeTanque As String = Chave(0)

            objModeloMedidorDeTanqueBO = objModeloMedidorDeTanqueBP._obter(CInt(IdMModeloMedidorDeTanque))

            If objModeloMedidorDeTanqueBO IsNot Nothing Then
                objModeloMedidorDeTanqueBO.DefinirBDados(objModeloMedidorDeTanqueBP.BDados)
                ' _consultar runs on the object _obter returned, after its BDados has been set,
                ' and before the flag and the delete.
                objModeloMedidorDeTanqueBO._consultar()
                objModeloMedidorDeTanqueBO.IcSincronizando = True
                objModeloMedidorDeTanqueBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ModeloMedidorDeTanque", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Single integer key IdModeloECF, with the same lookup, load, flag and delete sequence as the
    ''' other single-key functions.
    ''' </summary>
    Private Function _excluirModeloECFServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim objModeloECFBP As New ModeloECFBP(Me.ServidorBDados, usuarioVO)
            Dim objModeloECFBO As New ModeloECFBO(objModeloECFBP.BDados)
            Dim Chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdModeloECF As String = Chave(0)

            objModeloECFBO = objModeloECFBP._obter(CInt(IdModeloECF))

            If objModeloECFBO IsNot Nothing Then
                objModeloECFBO.DefinirBDados(objModeloECFBP.BDados)
                objModeloECFBO._consultar()
                objModeloECFBO.IcSincronizando = True
                ' _excluir runs inside the Try, so any exception it raises skips the local cleanup
                ' and makes the function return False.
                objModeloECFBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ModeloECF", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Integer key IdModeloBomba: for "9", server row 9 is looked up and, if present, deleted
    ''' before the sync entry is removed.
    ''' </summary>
    Private Function _excluirModeloBombaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim objModeloBombaBP As New ModeloBombaBP(Me.ServidorBDados, usuarioVO)
            Dim objModeloBombaBO As New ModeloBombaBO(objModeloBombaBP.BDados)
            Dim Chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdModeloBomba As String = Chave(0)

            objModeloBombaBO = objModeloBombaBP._obter(CInt(IdModeloBomba))

            If objModeloBombaBO IsNot Nothing Then
                objModeloBombaBO.DefinirBDados(objModeloBombaBP.BDados)
                objModeloBombaBO._consultar()
                objModeloBombaBO.IcSincronizando = True
                objModeloBombaBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ModeloBomba", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' Logging happens after the event is raised, so an exception thrown by an event
            ' handler would escape the Catch without being logged.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Single integer key. An id larger than Integer.MaxValue, such as "3000000000", makes CInt
    ''' throw OverflowException, and the function returns False.
    ''' </summary>
    Private Function _excluirMFDLeiturasX_ReducoesZServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim objMFDLeiturasX_ReducoesZBP As New MFDLeiturasX_ReducoesZBP(Me.ServidorBDados, usuarioVO)
            Dim objMFDLeiturasX_ReducoesZBO As New MFDLeiturasX_ReducoesZBO(objMFDLeiturasX_ReducoesZBP.BDados)
            Dim Chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdMFDLeiturasX_ReducoesZ As String = Chave(0)

            objMFDLeiturasX_ReducoesZBO = objMFDLeiturasX_ReducoesZBP._obter(CInt(IdMFDLeiturasX_ReducoesZ))

            If objMFDLeiturasX_ReducoesZBO IsNot Nothing Then
                objMFDLeiturasX_ReducoesZBO.DefinirBDados(objMFDLeiturasX_ReducoesZBP.BDados)
                objMFDLeiturasX_ReducoesZBO._consultar()
                objMFDLeiturasX_ReducoesZBO.IcSincronizando = True
                objMFDLeiturasX_ReducoesZBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela MFDLeiturasX_ReducoesZ", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Two-part integer key: "120;3" becomes _obter(120, 3). A key with only one part fails on
    ''' Chave(1) and returns False before the server is touched.
    ''' </summary>
    Private Function _excluirMFDItensPorCupomServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim objMFDItensPorCupomBP As New MFDItensPorCupomBP(Me.ServidorBDados, usuarioVO)
            Dim objMFDItensPorCupomBO As New MFDItensPorCupomBO(objMFDItensPorCupomBP.BDados)
            Dim Chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdMFDItensPorCupom As String = Chave(0)
            Dim Item As String = Chave(1)

            objMFDItensPorCupomBO = objMFDItensPorCupomBP._obter(CInt(IdMFDItensPorCupom), CInt(Item))

            If objMFDItensPorCupomBO IsNot Nothing Then
                objMFDItensPorCupomBO.DefinirBDados(objMFDItensPorCupomBP.BDados)
                objMFDItensPorCupomBO._consultar()
                objMFDItensPorCupomBO.IcSincronizando = True
                objMFDItensPorCupomBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela MFDItensPorCupom", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' The key is a CpfCnpj string passed to _obter without conversion, so leading zeros and
    ''' punctuation reach the lookup unchanged.
    ''' </summary>
    Private Function _excluirMFDItensCadastradosServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim objMFDItensCadastradosBP As New MFDItensCadastradosBP(Me.ServidorBDados, usuarioVO)
            Dim objMFDItensCadastradosBO As New MFDItensCadastradosBO(objMFDItensCadastradosBP.BDados)
            Dim Chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CpfCnpj As String = Chave(0)

            ' No CInt runs here, unlike in the integer-key functions, so a non-numeric key does
            ' not fail at this step; any matching rules belong to _obter.
            objMFDItensCadastradosBO = objMFDItensCadastradosBP._obter(CpfCnpj)

            If objMFDItensCadastradosBO IsNot Nothing Then
                objMFDItensCadastradosBO.DefinirBDados(objMFDItensCadastradosBP.BDados)
                objMFDItensCadastradosBO._consultar()
                objMFDItensCadastradosBO.IcSincronizando = True
                objMFDItensCadastradosBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela MFDItensCadastrados", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' IdTabelaECF is also passed on as the raw string from the key, so "0012" reaches _obter as
    ''' "0012", not as 12.
    ''' </summary>
    Private Function _excluirMFDIdentidadeECFServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim objMFDIdentidadeECFBP As New MFDIdentidadeECFBP(Me.ServidorBDados, usuarioVO)
            Dim objMFDIdentidadeECFBO As New MFDIdentidadeECFBO(objMFDIdentidadeECFBP.BDados)
            Dim Chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdTabelaECF As String = Chave(0)

            objMFDIdentidadeECFBO = objMFDIdentidadeECFBP._obter(IdTabelaECF)

            If objMFDIdentidadeECFBO IsNot Nothing Then
                objMFDIdentidadeECFBO.DefinirBDados(objMFDIdentidadeECFBP.BDados)
                objMFDIdentidadeECFBO._consultar()
                objMFDIdentidadeECFBO.IcSincronizando = True
                objMFDIdentidadeECFBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela MFDIdentidadeECF", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Integer key IdMFDCuponsFiscais. The local entry is removed whether or not the row still
    ''' exists on the server.
    ''' </summary>
    Private Function _excluirMFDCuponsFiscaisServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim objMFDCuponsFiscaisBP As New MFDCuponsFiscaisBP(Me.ServidorBDados, usuarioVO)
            Dim objMFDCuponsFiscaisBO As New MFDCuponsFiscaisBO(objMFDCuponsFiscaisBP.BDados)
            Dim Chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdMFDCuponsFiscais As String = Chave(0)

            objMFDCuponsFiscaisBO = objMFDCuponsFiscaisBP._obter(CInt(IdMFDCuponsFiscais))

            If objMFDCuponsFiscaisBO IsNot Nothing Then
                objMFDCuponsFiscaisBO.DefinirBDados(objMFDCuponsFiscaisBP.BDados)
                objMFDCuponsFiscaisBO._consultar()
                objMFDCuponsFiscaisBO.IcSincronizando = True
                objMFDCuponsFiscaisBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela MFDCuponsFiscais", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Another CpfCnpj string key passed without conversion, handled the same way as in the
    ''' MFDItensCadastrados function.
    ''' </summary>
    Private Function _excluirMFDContribuintesPorLeitMFServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim objMFDContribuintesPorLeitMFBP As New MFDContribuintesPorLeitMFBP(Me.ServidorBDados, usuarioVO)
            Dim objMFDContribuintesPorLeitMFBO As New MFDContribuintesPorLeitMFBO(objMFDContribuintesPorLeitMFBP.BDados)
            Dim Chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CpfCnpj As String = Chave(0)

            objMFDContribuintesPorLeitMFBO = objMFDContribuintesPorLeitMFBP._obter(CpfCnpj)

            If objMFDContribuintesPorLeitMFBO IsNot Nothing Then
                objMFDContribuintesPorLeitMFBO.DefinirBDados(objMFDContribuintesPorLeitMFBP.BDados)
                objMFDContribuintesPorLeitMFBO._consultar()
                objMFDContribuintesPorLeitMFBO.IcSincronizando = True
                objMFDContribuintesPorLeitMFBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela MFDContribuintesPorLeitMF", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Integer key IdMFDAliquotas. Parse, lookup and delete failures all end in the same Catch, so
    ''' False does not say which step failed; only the logged exception does.
    ''' </summary>
    Private Function _excluirMFDAliquotasServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim objMFDAliquotasBP As New MFDAliquotasBP(Me.ServidorBDados, usuarioVO)
            Dim objMFDAliquotasBO As New MFDAliquotasBO(objMFDAliquotasBP.BDados)
            Dim Chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdMFDAliquotas As String = Chave(0)

            objMFDAliquotasBO = objMFDAliquotasBP._obter(CInt(IdMFDAliquotas))

            If objMFDAliquotasBO IsNot Nothing Then
                objMFDAliquotasBO.DefinirBDados(objMFDAliquotasBP.BDados)
                objMFDAliquotasBO._consultar()
                objMFDAliquotasBO.IcSincronizando = True
                objMFDAliquotasBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela MFDAliquotas", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Two integer parts, IdMenuTWC;Ordem: "4;10" calls _obter(4, 10). The part order in DsChave
    ''' must match the argument order, since swapping the parts looks up a different row.
    ''' </summary>
    Private Function _excluirMenuTWCServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim objMenuTWCBP As New MenuTWCBP(Me.ServidorBDados, usuarioVO)
            Dim objMenuTWCBO As New MenuTWCBO(objMenuTWCBP.BDados)
            Dim Chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdMenuTWC As String = Chave(0)
            Dim Ordem As String = Chave(1)

            objMenuTWCBO = objMenuTWCBP._obter(CInt(IdMenuTWC), CInt(Ordem))

            If objMenuTWCBO IsNot Nothing Then
                objMenuTWCBO.DefinirBDados(objMenuTWCBP.BDados)
                objMenuTWCBO._consultar()
                objMenuTWCBO.IcSincronizando = True
                objMenuTWCBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela MenuTWC", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Key IdBomba;IdTanque, both integers: "5;2" calls _obter(5, 2). Both parts are required; a
    ''' key with one part throws on Chave(1) and yields False.
    ''' </summary>
    Private Function _excluirMedidorDeTanqueServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim objMedidorDeTanqueBP As New MedidorDeTanqueBP(Me.ServidorBDados, usuarioVO)
            Dim objMedidorDeTanqueBO As New MedidorDeTanqueBO(objMedidorDeTanqueBP.BDados)
            Dim Chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdBomba As String = Chave(0)
            Dim IdTanque As String = Chave(1)

            objMedidorDeTanqueBO = objMedidorDeTanqueBP._obter(CInt(IdBomba), CInt(IdTanque))

            If objMedidorDeTanqueBO IsNot Nothing Then
                objMedidorDeTanqueBO.DefinirBDados(objMedidorDeTanqueBP.BDados)
                objMedidorDeTanqueBO._consultar()
                objMedidorDeTanqueBO.IcSincronizando = True
                objMedidorDeTanqueBO._excluir()
            End If

            ' As in every function here, the sync entry is identified by IdSincronizacao, not by
            ' the parsed key.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela MedidorDeTanque", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The error is reported and the function returns rather than rethrowing, so a caller
            ' working through several entries can go on to the next one.
            Return False

        End Try

    End Function

#End Region

End Class
