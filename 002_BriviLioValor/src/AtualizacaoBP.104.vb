' These methods apply, on the server database, the deletions recorded in synchronization entries.
' Each one splits the entry's DsChave on ";" to get the key parts and builds a BP from
' ServidorBDados and usuarioVO. It fetches the matching object through _obter and, when one is
' found, binds it to the BP's BDados, reloads it, sets IcSincronizando and deletes it. The local
' synchronization entry is then removed with _excluirSincronizacaoLocal. Any exception raises
' Andamento with Erros, is written to the "Sincronizacao" text log and becomes a False result,
' with the entry left in place.
Imports BriviLio.Valor.Comum
Imports Newtonsoft.Json
Imports BriviLio.Valor.Controlador
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.ValorNFe
Imports BriviLio.Valor.DFe
Imports System.Drawing.Printing
Imports NReco.PdfGenerator
Imports DFe.Classes

Partial Public Class AtualizacaoBP

#Region "shared: Atualização Banco de Dados"

#Region "F"
    ''' <summary>
    ''' Deletes a ParametroPortalCliente row keyed only by the first ";" part of DsChave, so "12;x"
    ''' looks up id "12" and ignores "x". Returns True once any matching row and the local entry are
    ''' both gone, and False on any exception.
    ''' </summary>
    Private Function _excluirParametroPortalClienteServidor(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO,
                                        QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            ' A new BP is built for each call. Its BDados is used by every later step, so the
            ' lookup, reload and delete all go through one connection object.
            Dim ParametroPortalClienteBP As BriviLio.Valor.ParametroPortalClienteBP = New BriviLio.Valor.ParametroPortalClienteBP(ServidorBDados, usuarioVO)
            Dim ParametroPortalClienteBO As BriviLio.Valor.ParametroPortalClienteBO = New BriviLio.Valor.ParametroPortalClienteBO(ParametroPortalClienteBP.BDados)
            ' Split keeps empty parts, so "12;" gives {"12",""}. A key with no ";" gives a single
            ' element holding the whole string. A Nothing DsChave throws here and ends in the
            ' Catch, returning False.
            Dim ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim StrIdParametroPortalCliente = ArrChave(0)
            ' The result of _obter replaces the instance built on the line above. When it is
            ' Nothing, no delete is attempted.
            ParametroPortalClienteBO = ParametroPortalClienteBP._obter(StrIdParametroPortalCliente)
            If ParametroPortalClienteBO IsNot Nothing Then
                ' The object is bound to the BP's BDados before anything else, so _consultar and
                ' _excluir run through the same BDados that the lookup used.
                ParametroPortalClienteBO.DefinirBDados(ParametroPortalClienteBP.BDados)
                ParametroPortalClienteBO._consultar()
                ' The flag is set after _consultar and right before _excluir, so it is in place
                ' when the delete runs. How _excluir reacts to it is decided inside the BO.
                ParametroPortalClienteBO.IcSincronizando = True
                ParametroPortalClienteBO._excluir()
            End If
            ' This line is reached both after a delete and when no row matched, so a key with no
            ' server row still has its entry removed. If this call throws, the server row is
            ' already gone, yet the method returns False and the entry stays.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The progress counters are only passed through and never changed here. The label
            ' names the table, so a listener can tell which deletion failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ParametroPortalCliente", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            ' The log call receives the exception object as well as its message, after the event
            ' has been raised.
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The exception is not rethrown, so the caller learns of a failure only through this
            ' False.
            Return False
        End Try
    End Function

#End Region

#Region "L"
    ''' <summary>
    ''' Deletes a ParametroModoControleVendaCartao row keyed by "id;empresa", so "5;2" looks up id
    ''' "5" in company "2". Only the first two parts are read.
    ''' </summary>
    Private Function _excluirParametroModoControleVendaCartaoServidor(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO,
                                        QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ParametroModoControleVendaCartaoBP As BriviLio.Valor.ParametroModoControleVendaCartaoBP = New BriviLio.Valor.ParametroModoControleVendaCartaoBP(ServidorBDados, usuarioVO)
            Dim ParametroModoControleVendaCartaoBO As BriviLio.Valor.ParametroModoControleVendaCartaoBO = New BriviLio.Valor.ParametroModoControleVendaCartaoBO(ParametroModoControleVendaCartaoBP.BDados)
            Dim ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim StrIdParametroModoControleVendaCartao = ArrChave(0)
            ' A key without a second part, such as "5", throws IndexOutOfRangeException here
            ' before any lookup. The Catch then returns False and the entry is kept.
            Dim StrIdEmpresa = ArrChave(1)
            ' Both parts are passed as text, unconverted, with the id first and the company
            ' second.
            ParametroModoControleVendaCartaoBO = ParametroModoControleVendaCartaoBP._obter(StrIdParametroModoControleVendaCartao, StrIdEmpresa)
            If ParametroModoControleVendaCartaoBO IsNot Nothing Then
                ParametroModoControleVendaCartaoBO.DefinirBDados(ParametroModoControleVendaCartaoBP.BDados)
                ParametroModoControleVendaCartaoBO._consultar()
                ParametroModoControleVendaCartaoBO.IcSincronizando = True
                ParametroModoControleVendaCartaoBO._excluir()
            End If
            ' The local entry is removed only after the lookup and any delete succeed. An
            ' exception earlier in the method leaves it in place.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ParametroModoControleVendaCartao", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a ParametroLmc row keyed by "id;empresa". For example, "9;1" passes "9" and "1" to
    ''' _obter.
    ''' </summary>
    Private Function _excluirParametroLmcServidor(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO,
                                        QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ParametroLmcBP As BriviLio.Valor.ParametroLmcBP = New BriviLio.Valor.ParametroLmcBP(ServidorBDados, usuarioVO)
            Dim ParametroLmcBO As BriviLio.Valor.ParametroLmcBO = New BriviLio.Valor.ParametroLmcBO(ParametroLmcBP.BDados)
            Dim ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim StrIdParametroLmc = ArrChave(0)
            ' A one-part key fails at this index and returns False without touching the server.
            Dim StrIdEmpresa = ArrChave(1)
            ParametroLmcBO = ParametroLmcBP._obter(StrIdParametroLmc, StrIdEmpresa)
            If ParametroLmcBO IsNot Nothing Then
                ParametroLmcBO.DefinirBDados(ParametroLmcBP.BDados)
                ParametroLmcBO._consultar()
                ParametroLmcBO.IcSincronizando = True
                ParametroLmcBO._excluir()
            End If
            ' A missing ParametroLmc row does not block cleanup: the entry is removed whenever no
            ' exception occurred.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ParametroLmc", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

#End Region

#Region "M"
    ''' <summary>
    ''' Deletes a ParametroIntegracao row keyed only by the first ";" part of DsChave. Further parts
    ''' are ignored.
    ''' </summary>
    Private Function _excluirParametroIntegracaoServidor(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO,
                                        QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ParametroIntegracaoBP As BriviLio.Valor.ParametroIntegracaoBP = New BriviLio.Valor.ParametroIntegracaoBP(ServidorBDados, usuarioVO)
            Dim ParametroIntegracaoBO As BriviLio.Valor.ParametroIntegracaoBO = New BriviLio.Valor.ParametroIntegracaoBO(ParametroIntegracaoBP.BDados)
            Dim ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim StrIdParametroIntegracao = ArrChave(0)
            ' _obter takes this single id. A Nothing result skips straight to removing the local
            ' entry.
            ParametroIntegracaoBO = ParametroIntegracaoBP._obter(StrIdParametroIntegracao)
            If ParametroIntegracaoBO IsNot Nothing Then
                ParametroIntegracaoBO.DefinirBDados(ParametroIntegracaoBP.BDados)
                ParametroIntegracaoBO._consultar()
                ParametroIntegracaoBO.IcSincronizando = True
                ParametroIntegracaoBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The table label is the only thing that tells a listener which deletion failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ParametroIntegracao", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
#End Region

#Region "P"
    ''' <summary>
    ''' Deletes a ParametroImpressora row keyed by four parts, "id;IcSic;Modelo;Numero". For
    ''' example, "3;S;2;1" gives id "3", IcSic "S", Modelo "2" and Numero "1".
    ''' </summary>
    Private Function _excluirParametroImpressoraServidor(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO,
                                        QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ParametroImpressoraBP As BriviLio.Valor.ParametroImpressoraBP = New BriviLio.Valor.ParametroImpressoraBP(ServidorBDados, usuarioVO)
            Dim ParametroImpressoraBO As BriviLio.Valor.ParametroImpressoraBO = New BriviLio.Valor.ParametroImpressoraBO(ParametroImpressoraBP.BDados)
            Dim ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim StrIdParametroImpressora = ArrChave(0)
            Dim StrIcSic = ArrChave(1)
            Dim StrModelo = ArrChave(2)
            ' A key with fewer than four parts throws at the first missing index, before _obter
            ' runs. The Catch then returns False and the entry remains.
            Dim StrNumero = ArrChave(3)
            ' The parts are passed in key order. A key written in any other order would look up a
            ' different row or none.
            ParametroImpressoraBO = ParametroImpressoraBP._obter(StrIdParametroImpressora, StrIcSic, StrModelo, StrNumero)
            If ParametroImpressoraBO IsNot Nothing Then
                ParametroImpressoraBO.DefinirBDados(ParametroImpressoraBP.BDados)
                ParametroImpressoraBO._consultar()
                ParametroImpressoraBO.IcSincronizando = True
                ParametroImpressoraBO._excluir()
            End If
            ' After the four-part lookup, cleanup follows the same rule as the other methods: the
            ' entry is removed whether or not a row was found.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ParametroImpressora", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
#End Region

#Region "V"
    ''' <summary>
    ''' Deletes a ParametroEmpresaUsuaria row keyed only by the first ";" part of DsChave. An empty
    ''' key gives the id "".
    ''' </summary>
    Private Function _excluirParametroEmpresaUsuariaServidor(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO,
                                        QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ParametroEmpresaUsuariaBP As BriviLio.Valor.ParametroEmpresaUsuariaBP = New BriviLio.Valor.ParametroEmpresaUsuariaBP(ServidorBDados, usuarioVO)
            Dim ParametroEmpresaUsuariaBO As BriviLio.Valor.ParametroEmpresaUsuariaBO = New BriviLio.Valor.ParametroEmpresaUsuariaBO(ParametroEmpresaUsuariaBP.BDados)
            Dim ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim StrIdParametroEmpresaUsuaria = ArrChave(0)
            ' A Nothing result means no row matched the id, and the method goes straight on to
            ' remove the entry.
            ParametroEmpresaUsuariaBO = ParametroEmpresaUsuariaBP._obter(StrIdParametroEmpresaUsuaria)
            If ParametroEmpresaUsuariaBO IsNot Nothing Then
                ParametroEmpresaUsuariaBO.DefinirBDados(ParametroEmpresaUsuariaBP.BDados)
                ParametroEmpresaUsuariaBO._consultar()
                ParametroEmpresaUsuariaBO.IcSincronizando = True
                ParametroEmpresaUsuariaBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ParametroEmpresaUsuaria", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
#End Region

#Region "Z"
    ''' <summary>
    ''' Deletes a ParametroEMail row keyed only by the first ";" part of DsChave. Other parts are
    ''' ignored.
    ''' </summary>
    Private Function _excluirParametroEMailServidor(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO,
                                        QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ParametroEMailBP As BriviLio.Valor.ParametroEMailBP = New BriviLio.Valor.ParametroEMailBP(ServidorBDados, usuarioVO)
            Dim ParametroEMailBO As BriviLio.Valor.ParametroEMailBO = New BriviLio.Valor.ParametroEMailBO(ParametroEMailBP.BDados)
            Dim ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim StrIdParametroEMail = ArrChave(0)
            ParametroEMailBO = ParametroEMailBP._obter(StrIdParametroEMail)
            If ParametroEMailBO IsNot Nothing Then
                ParametroEMailBO.DefinirBDados(ParametroEMailBP.BDados)
                ParametroEMailBO._consultar()
                ParametroEMailBO.IcSincronizando = True
                ParametroEMailBO._excluir()
            End If
            ' The entry is removed only when no earlier step threw. The True result below reports
            ' both the delete and the cleanup.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ParametroEMail", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a ParametroCurvaABC row keyed by "id;empresa". For example, "4;7" passes "4" and "7"
    ''' to _obter.
    ''' </summary>
    Private Function _excluirParametroCurvaABCServidor(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO,
                                        QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ParametroCurvaABCBP As BriviLio.Valor.ParametroCurvaABCBP = New BriviLio.Valor.ParametroCurvaABCBP(ServidorBDados, usuarioVO)
            Dim ParametroCurvaABCBO As BriviLio.Valor.ParametroCurvaABCBO = New BriviLio.Valor.ParametroCurvaABCBO(ParametroCurvaABCBP.BDados)
            Dim ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim StrIdParametroCurvaABC = ArrChave(0)
            ' A one-part key throws here. The Catch turns that into False and the entry is kept.
            Dim StrIdEmpresa = ArrChave(1)
            ParametroCurvaABCBO = ParametroCurvaABCBP._obter(StrIdParametroCurvaABC, StrIdEmpresa)
            If ParametroCurvaABCBO IsNot Nothing Then
                ParametroCurvaABCBO.DefinirBDados(ParametroCurvaABCBP.BDados)
                ParametroCurvaABCBO._consultar()
                ParametroCurvaABCBO.IcSincronizando = True
                ParametroCurvaABCBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ParametroCurvaABC", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a ParametroContaGerencial row keyed only by the first ";" part of DsChave.
    ''' </summary>
    Private Function _excluirParametroContaGerencialServidor(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO,
                                        QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ParametroContaGerencialBP As BriviLio.Valor.ParametroContaGerencialBP = New BriviLio.Valor.ParametroContaGerencialBP(ServidorBDados, usuarioVO)
            Dim ParametroContaGerencialBO As BriviLio.Valor.ParametroContaGerencialBO = New BriviLio.Valor.ParametroContaGerencialBO(ParametroContaGerencialBP.BDados)
            Dim ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim StrIdParametroContaGerencial = ArrChave(0)
            ParametroContaGerencialBO = ParametroContaGerencialBP._obter(StrIdParametroContaGerencial)
            If ParametroContaGerencialBO IsNot Nothing Then
                ParametroContaGerencialBO.DefinirBDados(ParametroContaGerencialBP.BDados)
                ' The object is reloaded after being bound to the BP's BDados, so the delete works
                ' on data read through that connection.
                ParametroContaGerencialBO._consultar()
                ParametroContaGerencialBO.IcSincronizando = True
                ParametroContaGerencialBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ParametroContaGerencial", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a ParametroConciliadoraCartao row keyed only by the first ";" part of DsChave.
    ''' </summary>
    Private Function _excluirParametroConciliadoraCartaoServidor(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO,
                                        QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ParametroConciliadoraCartaoBP As BriviLio.Valor.ParametroConciliadoraCartaoBP = New BriviLio.Valor.ParametroConciliadoraCartaoBP(ServidorBDados, usuarioVO)
            Dim ParametroConciliadoraCartaoBO As BriviLio.Valor.ParametroConciliadoraCartaoBO = New BriviLio.Valor.ParametroConciliadoraCartaoBO(ParametroConciliadoraCartaoBP.BDados)
            Dim ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim StrIdParametroConciliadoraCartao = ArrChave(0)
            ParametroConciliadoraCartaoBO = ParametroConciliadoraCartaoBP._obter(StrIdParametroConciliadoraCartao)
            If ParametroConciliadoraCartaoBO IsNot Nothing Then
                ParametroConciliadoraCartaoBO.DefinirBDados(ParametroConciliadoraCartaoBP.BDados)
                ParametroConciliadoraCartaoBO._consultar()
                ParametroConciliadoraCartaoBO.IcSincronizando = True
                ParametroConciliadoraCartaoBO._excluir()
            End If
            ' This runs even when _obter found nothing, so a key whose row is already missing is
            ' still cleared.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ParametroConciliadoraCartao", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a ParametroColetaDeSangria row keyed only by the first ";" part of DsChave.
    ''' </summary>
    Private Function _excluirParametroColetaDeSangriaServidor(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO,
                                        QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ParametroColetaDeSangriaBP As BriviLio.Valor.ParametroColetaDeSangriaBP = New BriviLio.Valor.ParametroColetaDeSangriaBP(ServidorBDados, usuarioVO)
            Dim ParametroColetaDeSangriaBO As BriviLio.Valor.ParametroColetaDeSangriaBO = New BriviLio.Valor.ParametroColetaDeSangriaBO(ParametroColetaDeSangriaBP.BDados)
            Dim ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim StrIdParametroColetaDeSangria = ArrChave(0)
            ParametroColetaDeSangriaBO = ParametroColetaDeSangriaBP._obter(StrIdParametroColetaDeSangria)
            If ParametroColetaDeSangriaBO IsNot Nothing Then
                ParametroColetaDeSangriaBO.DefinirBDados(ParametroColetaDeSangriaBP.BDados)
                ParametroColetaDeSangriaBO._consultar()
                ParametroColetaDeSangriaBO.IcSincronizando = True
                ParametroColetaDeSangriaBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The failure is reported with this table's label. Processing continues in the caller,
            ' since only False comes back.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ParametroColetaDeSangria", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a ParametroBoleto row keyed only by the first ";" part of DsChave.
    ''' </summary>
    Private Function _excluirParametroBoletoServidor(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO,
                                        QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ParametroBoletoBP As BriviLio.Valor.ParametroBoletoBP = New BriviLio.Valor.ParametroBoletoBP(ServidorBDados, usuarioVO)
            Dim ParametroBoletoBO As BriviLio.Valor.ParametroBoletoBO = New BriviLio.Valor.ParametroBoletoBO(ParametroBoletoBP.BDados)
            Dim ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim StrIdParametroBoleto = ArrChave(0)
            ParametroBoletoBO = ParametroBoletoBP._obter(StrIdParametroBoleto)
            If ParametroBoletoBO IsNot Nothing Then
                ParametroBoletoBO.DefinirBDados(ParametroBoletoBP.BDados)
                ParametroBoletoBO._consultar()
                ParametroBoletoBO.IcSincronizando = True
                ' Any exception from the delete skips the entry removal below, so the entry stays
                ' and the method returns False.
                ParametroBoletoBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ParametroBoleto", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
#End Region

#Region "1"
    ''' <summary>
    ''' Deletes a ParametroAlmoxarifado row keyed only by the first ";" part of DsChave.
    ''' </summary>
    Private Function _excluirParametroAlmoxarifadoServidor(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO,
                                        QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ParametroAlmoxarifadoBP As BriviLio.Valor.ParametroAlmoxarifadoBP = New BriviLio.Valor.ParametroAlmoxarifadoBP(ServidorBDados, usuarioVO)
            Dim ParametroAlmoxarifadoBO As BriviLio.Valor.ParametroAlmoxarifadoBO = New BriviLio.Valor.ParametroAlmoxarifadoBO(ParametroAlmoxarifadoBP.BDados)
            Dim ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim StrIdParametroAlmoxarifado = ArrChave(0)
            ParametroAlmoxarifadoBO = ParametroAlmoxarifadoBP._obter(StrIdParametroAlmoxarifado)
            If ParametroAlmoxarifadoBO IsNot Nothing Then
                ParametroAlmoxarifadoBO.DefinirBDados(ParametroAlmoxarifadoBP.BDados)
                ParametroAlmoxarifadoBO._consultar()
                ParametroAlmoxarifadoBO.IcSincronizando = True
                ParametroAlmoxarifadoBO._excluir()
            End If
            ' This is reached whether or not a row was found, as long as nothing before it threw.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ParametroAlmoxarifado", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
#End Region

#Region "4"
    ''' <summary>
    ''' Deletes a PagamentoPorLanCcPessoa row keyed by five parts,
    ''' "id;IdLancamentoCc;IdPessoa;DtVencimento;IcTipoRegistro". For example, "1;20;300;d;A" passes
    ''' those five strings to _obter in that order.
    ''' </summary>
    Private Function _excluirPagamentoPorLanCcPessoaServidor(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO,
                                        QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim PagamentoPorLanCcPessoaBP As BriviLio.Valor.PagamentoPorLanCcPessoaBP = New BriviLio.Valor.PagamentoPorLanCcPessoaBP(ServidorBDados, usuarioVO)
            Dim PagamentoPorLanCcPessoaBO As BriviLio.Valor.PagamentoPorLanCcPessoaBO = New BriviLio.Valor.PagamentoPorLanCcPessoaBO(PagamentoPorLanCcPessoaBP.BDados)
            Dim ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim StrIdPagamentoPorLanCcPessoa = ArrChave(0)
            Dim StrIdLancamentoCc = ArrChave(1)
            Dim StrIdPessoa = ArrChave(2)
            ' The due date stays text exactly as written in the key and is passed on without
            ' parsing, so no date format is checked here.
            Dim DtVencimento = ArrChave(3)
            ' A key with fewer than five parts throws at the first missing index, at the latest
            ' here, before any lookup. The method then returns False.
            Dim StrIcTipoRegistro = ArrChave(4)
            ' All five parts are passed in key order, so a key built in any other order would not
            ' match the intended row.
            PagamentoPorLanCcPessoaBO = PagamentoPorLanCcPessoaBP._obter(StrIdPagamentoPorLanCcPessoa, StrIdLancamentoCc, StrIdPessoa, DtVencimento, StrIcTipoRegistro)
            If PagamentoPorLanCcPessoaBO IsNot Nothing Then
                PagamentoPorLanCcPessoaBO.DefinirBDados(PagamentoPorLanCcPessoaBP.BDados)
                PagamentoPorLanCcPessoaBO._consultar()
                PagamentoPorLanCcPessoaBO.IcSincronizando = True
                PagamentoPorLanCcPessoaBO._excluir()
            End If
            ' Cleanup runs after the five-part delete, or when no row matched, and is skipped by
            ' any earlier exception.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela PagamentoPorLanCcPessoa", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
#End Region

#End Region
End Class
