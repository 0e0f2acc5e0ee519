' Applies deletions from sync entries to the local database, with one function per table and the
' same steps in each. Each function splits the entry's DsChave on semicolons and converts the
' parts to the types that table's BP _obter takes. It loads the record, points it at LocalBDados,
' consults it, sets IcSincronizando and deletes it, then calls _excluirSincronizacaoServidor with
' the entry's IdSincronizacao. Any exception raises Andamento with
' AndamentoProcessamento.ExclusaoLocal, is logged through LogErrosEmTxt and gives False. Success
' gives True, even when no local record was found for the key.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum.Util

Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' Deletes the local FechamentoCartaoBandeira record named by a three-part key and returns True
    ''' once the sync entry has also been passed to _excluirSincronizacaoServidor; returns False if
    ''' any step throws.
    ''' </summary>
    Private Function _excluirFechamentoCartaoBandeiraLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                       ByVal QtTotalDeRegistro As Integer,
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _FechamentoCartaoBandeiraBP As New FechamentoCartaoBandeiraBP(LocalBDados, usuarioVO)
            Dim _FechamentoCartaoBandeiraBO As New FechamentoCartaoBandeiraBO(LocalBDados)
            ' For a DsChave of "5;12;3", the split gives {"5", "12", "3"}; parts past the third
            ' are ignored, and a key with fewer than three parts makes _Vetor(2) throw
            ' IndexOutOfRangeException, which the Catch turns into False.
            Dim _Vetor As String() = SincronizacaoBO.DsChave.Split(";")
            Dim _Chave1 As String = _Vetor(0)
            Dim _Chave2 As String = _Vetor(1)
            Dim _Chave3 As String = _Vetor(2)
            ' Each part is converted with CType, so "5;12;3" becomes 5, 12, 3 in that order; a
            ' part that is blank or not numeric throws InvalidCastException. The instance built on
            ' the line above is replaced by whatever _obter returns.
            _FechamentoCartaoBandeiraBO = _FechamentoCartaoBandeiraBP._obter(CType(_Chave1, Integer), CType(_Chave2, Integer), CType(_Chave3, Integer))
            ' When _obter finds nothing, no deletion happens, but the sync entry is still cleared
            ' and True returned, so a record already absent locally counts as done.
            If Not IsNothing(_FechamentoCartaoBandeiraBO) Then
                ' LocalBDados is passed to the returned object before _consultar and _excluir are
                ' called on it.
                _FechamentoCartaoBandeiraBO.DefinirBDados(LocalBDados)
                _FechamentoCartaoBandeiraBO._consultar()
                ' The flag is set after _consultar and right before _excluir, so it is in place
                ' when the deletion runs.
                _FechamentoCartaoBandeiraBO.IcSincronizando = True
                _FechamentoCartaoBandeiraBO._excluir()
            End If
            ' Called only after the deletion steps finish without throwing; if any earlier step
            ' fails, control jumps to the Catch and this call never runs.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch _Excecao As Exception
            ' The progress event reports the processed and total counts the caller passed in, plus
            ' the table label and the exception text, so a listener can show which table's
            ' deletion failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela FechamentoCartaoBandeira", _Excecao.Message, AndamentoProcessamento.ExclusaoLocal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", _Excecao.Message, _Excecao)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same steps as the FechamentoCartaoBandeira deletion, but the key has two integer parts; a
    ''' DsChave with one part fails at _Vetor(1) and returns False.
    ''' </summary>
    Private Function _excluirFechamentoCartaoLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                       ByVal QtTotalDeRegistro As Integer,
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _FechamentoCartaoBP As New FechamentoCartaoBP(LocalBDados, usuarioVO)
            Dim _FechamentoCartaoBO As New FechamentoCartaoBO(LocalBDados)
            Dim _Vetor As String() = SincronizacaoBO.DsChave.Split(";")
            Dim _Chave1 As String = _Vetor(0)
            Dim _Chave2 As String = _Vetor(1)
            ' For "8;20", _obter receives 8 and 20; any third part in DsChave is not read.
            _FechamentoCartaoBO = _FechamentoCartaoBP._obter(CType(_Chave1, Integer), CType(_Chave2, Integer))
            If Not IsNothing(_FechamentoCartaoBO) Then
                _FechamentoCartaoBO.DefinirBDados(LocalBDados)
                _FechamentoCartaoBO._consultar()
                _FechamentoCartaoBO.IcSincronizando = True
                _FechamentoCartaoBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch _Excecao As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela FechamentoCartao", _Excecao.Message, AndamentoProcessamento.ExclusaoLocal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", _Excecao.Message, _Excecao)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a local FecDiario record whose key is an integer followed by a date, then clears the
    ''' sync entry; returns False on any exception.
    ''' </summary>
    Private Function _excluirFecDiarioLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                       ByVal QtTotalDeRegistro As Integer,
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _FecDiarioBP As New FecDiarioBP(LocalBDados, usuarioVO)
            Dim _FecDiarioBO As New FecDiarioBO(LocalBDados)
            Dim _Vetor As String() = SincronizacaoBO.DsChave.Split(";")
            Dim _Chave1 As String = _Vetor(0)
            Dim _Chave2 As String = _Vetor(1)
            ' The second part goes through CType to Date, which reads the text by the current
            ' culture's date rules, so text that culture cannot parse throws InvalidCastException
            ' and the function returns False.
            _FecDiarioBO = _FecDiarioBP._obter(CType(_Chave1, Integer), CType(_Chave2, Date))
            If Not IsNothing(_FecDiarioBO) Then
                _FecDiarioBO.DefinirBDados(LocalBDados)
                _FecDiarioBO._consultar()
                _FecDiarioBO.IcSincronizando = True
                _FecDiarioBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch _Excecao As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela FecDiario", _Excecao.Message, AndamentoProcessamento.ExclusaoLocal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", _Excecao.Message, _Excecao)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a local FaturamentoCartoes record by a two-part integer key, then clears the sync
    ''' entry; returns False on any exception.
    ''' </summary>
    Private Function _excluirFaturamentoCartoesLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                       ByVal QtTotalDeRegistro As Integer,
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _FaturamentoCartoesBP As New FaturamentoCartoesBP(LocalBDados, usuarioVO)
            Dim _FaturamentoCartoesBO As New FaturamentoCartoesBO(LocalBDados)
            Dim _Vetor As String() = SincronizacaoBO.DsChave.Split(";")
            Dim _Chave1 As String = _Vetor(0)
            Dim _Chave2 As String = _Vetor(1)
            ' Both parts must convert to Integer; a value outside the Integer range throws
            ' OverflowException and ends in the Catch.
            _FaturamentoCartoesBO = _FaturamentoCartoesBP._obter(CType(_Chave1, Integer), CType(_Chave2, Integer))
            If Not IsNothing(_FaturamentoCartoesBO) Then
                _FaturamentoCartoesBO.DefinirBDados(LocalBDados)
                _FaturamentoCartoesBO._consultar()
                _FaturamentoCartoesBO.IcSincronizando = True
                _FaturamentoCartoesBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch _Excecao As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela FaturamentoCartoes", _Excecao.Message, AndamentoProcessamento.ExclusaoLocal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", _Excecao.Message, _Excecao)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a local FabricanteBomba record by a single integer key, then clears the sync entry;
    ''' returns False on any exception.
    ''' </summary>
    Private Function _excluirFabricanteBombaLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                       ByVal QtTotalDeRegistro As Integer,
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _FabricanteBombaBP As New FabricanteBombaBP(LocalBDados, usuarioVO)
            Dim _FabricanteBombaBO As New FabricanteBombaBO(LocalBDados)
            Dim _Vetor As String() = SincronizacaoBO.DsChave.Split(";")
            Dim _Chave1 As String = _Vetor(0)
            ' Only the first part is used, so "9;1" deletes by 9; an empty DsChave still gives one
            ' empty part, and converting it throws InvalidCastException.
            _FabricanteBombaBO = _FabricanteBombaBP._obter(CType(_Chave1, Integer))
            If Not IsNothing(_FabricanteBombaBO) Then
                _FabricanteBombaBO.DefinirBDados(LocalBDados)
                _FabricanteBombaBO._consultar()
                _FabricanteBombaBO.IcSincronizando = True
                _FabricanteBombaBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch _Excecao As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela FabricanteBomba", _Excecao.Message, AndamentoProcessamento.ExclusaoLocal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", _Excecao.Message, _Excecao)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a local ExtratoTEF record by a two-part integer key, then clears the sync entry;
    ''' returns False on any exception.
    ''' </summary>
    Private Function _excluirExtratoTEFLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                       ByVal QtTotalDeRegistro As Integer,
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _ExtratoTEFBP As New ExtratoTefBP(LocalBDados, usuarioVO)
            Dim _ExtratoTEFBO As New ExtratoTEFBO(LocalBDados)
            Dim _Vetor As String() = SincronizacaoBO.DsChave.Split(";")
            Dim _Chave1 As String = _Vetor(0)
            Dim _Chave2 As String = _Vetor(1)
            _ExtratoTEFBO = _ExtratoTEFBP._obter(CType(_Chave1, Integer), CType(_Chave2, Integer))
            If Not IsNothing(_ExtratoTEFBO) Then
                _ExtratoTEFBO.DefinirBDados(LocalBDados)
                _ExtratoTEFBO._consultar()
                _ExtratoTEFBO.IcSincronizando = True
                _ExtratoTEFBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch _Excecao As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ExtratoTEF", _Excecao.Message, AndamentoProcessamento.ExclusaoLocal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", _Excecao.Message, _Excecao)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a local ExtratoOFX record by a two-part integer key, then clears the sync entry;
    ''' returns False on any exception.
    ''' </summary>
    Private Function _excluirExtratoOFXLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                       ByVal QtTotalDeRegistro As Integer,
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _ExtratoOFXBP As New ExtratoOFXBP(LocalBDados, usuarioVO)
            Dim _ExtratoOFXBO As New ExtratoOFXBO(LocalBDados)
            Dim _Vetor As String() = SincronizacaoBO.DsChave.Split(";")
            Dim _Chave1 As String = _Vetor(0)
            Dim _Chave2 As String = _Vetor(1)
            ' A missing second part makes _Vetor(1) throw before _obter runs, so nothing is
            ' deleted and the sync entry stays.
            _ExtratoOFXBO = _ExtratoOFXBP._obter(CType(_Chave1, Integer), CType(_Chave2, Integer))
            If Not IsNothing(_ExtratoOFXBO) Then
                _ExtratoOFXBO.DefinirBDados(LocalBDados)
                _ExtratoOFXBO._consultar()
                _ExtratoOFXBO.IcSincronizando = True
                _ExtratoOFXBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch _Excecao As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ExtratoOFX", _Excecao.Message, AndamentoProcessamento.ExclusaoLocal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", _Excecao.Message, _Excecao)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a local ExtratoEletronicoCartaoEDI record by a three-part integer key, then clears
    ''' the sync entry; returns False on any exception.
    ''' </summary>
    Private Function _excluirExtratoEletronicoCartaoEDILocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                       ByVal QtTotalDeRegistro As Integer,
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _ExtratoEletronicoCartaoEDIBP As New ExtratoEletronicoCartaoEDIBP(LocalBDados, usuarioVO)
            Dim _ExtratoEletronicoCartaoEDIBO As New ExtratoEletronicoCartaoEDIBO(LocalBDados)
            Dim _Vetor As String() = SincronizacaoBO.DsChave.Split(";")
            Dim _Chave1 As String = _Vetor(0)
            Dim _Chave2 As String = _Vetor(1)
            Dim _Chave3 As String = _Vetor(2)
            _ExtratoEletronicoCartaoEDIBO = _ExtratoEletronicoCartaoEDIBP._obter(CType(_Chave1, Integer), CType(_Chave2, Integer), CType(_Chave3, Integer))
            If Not IsNothing(_ExtratoEletronicoCartaoEDIBO) Then
                _ExtratoEletronicoCartaoEDIBO.DefinirBDados(LocalBDados)
                _ExtratoEletronicoCartaoEDIBO._consultar()
                _ExtratoEletronicoCartaoEDIBO.IcSincronizando = True
                _ExtratoEletronicoCartaoEDIBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch _Excecao As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ExtratoEletronicoCartaoEDI", _Excecao.Message, AndamentoProcessamento.ExclusaoLocal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", _Excecao.Message, _Excecao)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a local EventoNFe record by a two-part integer key, then clears the sync entry;
    ''' returns False on any exception.
    ''' </summary>
    Private Function _excluirEventoNFeLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                       ByVal QtTotalDeRegistro As Integer,
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _EventoNFeBP As New EventoNFeBP(LocalBDados, usuarioVO)
            Dim _EventoNFeBO As New EventoNFeBO(LocalBDados)
            Dim _Vetor As String() = SincronizacaoBO.DsChave.Split(";")
            Dim _Chave1 As String = _Vetor(0)
            Dim _Chave2 As String = _Vetor(1)
            _EventoNFeBO = _EventoNFeBP._obter(CType(_Chave1, Integer), CType(_Chave2, Integer))
            If Not IsNothing(_EventoNFeBO) Then
                _EventoNFeBO.DefinirBDados(LocalBDados)
                _EventoNFeBO._consultar()
                _EventoNFeBO.IcSincronizando = True
                _EventoNFeBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch _Excecao As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela EventoNFe", _Excecao.Message, AndamentoProcessamento.ExclusaoLocal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", _Excecao.Message, _Excecao)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a local EventoFolhaDePagamentoFuncionario record by a four-part integer key, then
    ''' clears the sync entry; returns False on any exception.
    ''' </summary>
    Private Function _excluirEventoFolhaDePagamentoFuncionarioLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                       ByVal QtTotalDeRegistro As Integer,
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _EventoFolhaDePagamentoFuncionarioBP As New EventoFolhaDePagamentoFuncionarioBP(LocalBDados, usuarioVO)
            Dim _EventoFolhaDePagamentoFuncionarioBO As New EventoFolhaDePagamentoFuncionarioBO(LocalBDados)
            Dim _Vetor As String() = SincronizacaoBO.DsChave.Split(";")
            Dim _Chave1 As String = _Vetor(0)
            Dim _Chave2 As String = _Vetor(1)
            Dim _Chave3 As String = _Vetor(2)
            Dim _Chave4 As String = _Vetor(3)
            ' The four parts go to _obter in DsChave order, so "1;2;3;4" becomes 1, 2, 3, 4; fewer
            ' than four parts throw at _Vetor(3).
            _EventoFolhaDePagamentoFuncionarioBO = _EventoFolhaDePagamentoFuncionarioBP._obter(CType(_Chave1, Integer), CType(_Chave2, Integer), CType(_Chave3, Integer), CType(_Chave4, Integer))
            If Not IsNothing(_EventoFolhaDePagamentoFuncionarioBO) Then
                _EventoFolhaDePagamentoFuncionarioBO.DefinirBDados(LocalBDados)
                _EventoFolhaDePagamentoFuncionarioBO._consultar()
                _EventoFolhaDePagamentoFuncionarioBO.IcSincronizando = True
                _EventoFolhaDePagamentoFuncionarioBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch _Excecao As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela EventoFolhaDePagamentoFuncionario", _Excecao.Message, AndamentoProcessamento.ExclusaoLocal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", _Excecao.Message, _Excecao)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a local EventoFolhaDePagamento record by a two-part integer key, then clears the
    ''' sync entry; returns False on any exception.
    ''' </summary>
    Private Function _excluirEventoFolhaDePagamentoLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                       ByVal QtTotalDeRegistro As Integer,
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _EventoFolhaDePagamentoBP As New EventoFolhaDePagamentoBP(LocalBDados, usuarioVO)
            Dim _EventoFolhaDePagamentoBO As New EventoFolhaDePagamentoBO(LocalBDados)
            Dim _Vetor As String() = SincronizacaoBO.DsChave.Split(";")
            Dim _Chave1 As String = _Vetor(0)
            Dim _Chave2 As String = _Vetor(1)
            _EventoFolhaDePagamentoBO = _EventoFolhaDePagamentoBP._obter(CType(_Chave1, Integer), CType(_Chave2, Integer))
            If Not IsNothing(_EventoFolhaDePagamentoBO) Then
                _EventoFolhaDePagamentoBO.DefinirBDados(LocalBDados)
                _EventoFolhaDePagamentoBO._consultar()
                _EventoFolhaDePagamentoBO.IcSincronizando = True
                _EventoFolhaDePagamentoBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch _Excecao As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela EventoFolhaDePagamento", _Excecao.Message, AndamentoProcessamento.ExclusaoLocal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", _Excecao.Message, _Excecao)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a local EstoqueSisTubulacao record whose key is an integer, a byte and a date, then
    ''' clears the sync entry; returns False on any exception.
    ''' </summary>
    Private Function _excluirEstoqueSisTubulacaoLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                       ByVal QtTotalDeRegistro As Integer,
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _EstoqueSisTubulacaoBP As New EstoqueSisTubulacaoBP(LocalBDados, usuarioVO)
            Dim _EstoqueSisTubulacaoBO As New EstoqueSisTubulacaoBO(LocalBDados)
            Dim _Vetor As String() = SincronizacaoBO.DsChave.Split(";")
            Dim _Chave1 As String = _Vetor(0)
            Dim _Chave2 As String = _Vetor(1)
            Dim _Chave3 As String = _Vetor(2)
            ' The second part must fit a Byte (0 to 255), so "4;256;..." throws OverflowException;
            ' the third part is parsed as a date by the current culture.
            _EstoqueSisTubulacaoBO = _EstoqueSisTubulacaoBP._obter(CType(_Chave1, Integer), CType(_Chave2, Byte), CType(_Chave3, Date))
            If Not IsNothing(_EstoqueSisTubulacaoBO) Then
                _EstoqueSisTubulacaoBO.DefinirBDados(LocalBDados)
                _EstoqueSisTubulacaoBO._consultar()
                _EstoqueSisTubulacaoBO.IcSincronizando = True
                _EstoqueSisTubulacaoBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch _Excecao As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela EstoqueSisTubulacao", _Excecao.Message, AndamentoProcessamento.ExclusaoLocal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", _Excecao.Message, _Excecao)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a local EstoquePV record whose key has five parts (three integers, a date and a
    ''' byte), then clears the sync entry; returns False on any exception.
    ''' </summary>
    Private Function _excluirEstoquePVLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                       ByVal QtTotalDeRegistro As Integer,
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _EstoquePVBP As New EstoquePVBP(LocalBDados, usuarioVO)
            Dim _EstoquePVBO As New EstoquePVBO(LocalBDados)
            Dim _Vetor As String() = SincronizacaoBO.DsChave.Split(";")
            Dim _Chave1 As String = _Vetor(0)
            Dim _Chave2 As String = _Vetor(1)
            Dim _Chave3 As String = _Vetor(2)
            Dim _Chave4 As String = _Vetor(3)
            Dim _Chave5 As String = _Vetor(4)
            ' The part order is fixed: the fourth part is read as a date and the fifth as a byte,
            ' so a fifth part of "300" overflows Byte, the deletion is skipped and False is
            ' returned.
            _EstoquePVBO = _EstoquePVBP._obter(CType(_Chave1, Integer), CType(_Chave2, Integer), CType(_Chave3, Integer), CType(_Chave4, Date), CType(_Chave5, Byte))
            If Not IsNothing(_EstoquePVBO) Then
                _EstoquePVBO.DefinirBDados(LocalBDados)
                _EstoquePVBO._consultar()
                _EstoquePVBO.IcSincronizando = True
                _EstoquePVBO._excluir()
            End If
            ' As in every function here, this is reached only when parsing, loading and deleting
            ' all succeeded, so a failed entry is left in place.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch _Excecao As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela EstoquePV", _Excecao.Message, AndamentoProcessamento.ExclusaoLocal, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", _Excecao.Message, _Excecao)
            Return False
        End Try
    End Function
End Class
