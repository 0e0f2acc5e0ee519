' Server-side deletion handlers for synchronization. Each private function takes one pending
' SincronizacaoBO entry and splits its DsChave on semicolons into the key fields of one table. It
' asks that table's BP, built on the shared ServidorBDados and usuarioVO, for the matching record,
' then deletes it with IcSincronizando raised. Every handler runs the same order: look up, rebind
' BDados, _consultar, flag, _excluir, then _excluirSincronizacaoLocal for the entry. Success
' returns True; any exception is reported through Andamento and LogErrosEmTxt and returns False,
' and the local entry is not removed.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System
Imports System.ServiceModel
Imports System.IO.Path
Imports Newtonsoft.Json

Partial Public Class AtualizacaoBP


#Region "Sincronizacao Servidor"
    ''' <summary>
    ''' Deletes one LogFechamentoDiario row on the server, identified by a two-part key (company,
    ''' date). QtTotalDeRegistro and QtRegistroProcessado are read only in the Catch block, where
    ''' they go into the progress error report. No event is raised on success.
    ''' </summary>
    Private Function _excluirLogFechamentoDiarioServidor(ByVal SincronizacaoBO As SincronizacaoBO,
                                           ByVal QtTotalDeRegistro As Integer,
                                           ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            ' The BP is opened on the server database with the current user. The BO created on the
            ' next line is replaced by the result of _obter before it is used.
            Dim objLogFechamentoDiarioBP As New LogFechamentoDiarioBP(ServidorBDados, usuarioVO)
            Dim objLogFechamentoDiarioBO As New LogFechamentoDiarioBO(objLogFechamentoDiarioBP.BDados)

            ' Field positions are fixed: part 0 is the company, part 1 the date text. Extra parts
            ' are ignored. A key with one part, or an empty DsChave (which splits into a single
            ' empty part), throws IndexOutOfRangeException on the next index, and the Catch turns
            ' that into a False return.
            Dim DsChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = DsChave(0)
            Dim DtLogFechamentoDiario As String = DsChave(1)

            ' Both key parts are passed as strings, so any conversion to the column types happens
            ' inside the BP.
            objLogFechamentoDiarioBO = objLogFechamentoDiarioBP._obter(IdEmpresa, DtLogFechamentoDiario)


            ' Nothing means no matching server row. The delete is skipped, but the method still
            ' removes the local entry and returns True, so a record that is already gone counts as
            ' synchronized.
            If Not objLogFechamentoDiarioBO Is Nothing Then
                ' Binds the BO returned by _obter to the BP's BDados before _consultar and
                ' _excluir run on it.
                objLogFechamentoDiarioBO.DefinirBDados(objLogFechamentoDiarioBP.BDados)
                objLogFechamentoDiarioBO._consultar()
                ' The flag is set only after _consultar, so it is the last change made before
                ' _excluir.
                objLogFechamentoDiarioBO.IcSincronizando = True
                objLogFechamentoDiarioBO._excluir()
            End If

            ' Reached only when the lookup and delete raised nothing. Because it comes after
            ' _excluir, a failed delete leaves the sync entry in place.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The event carries the processed and total counts supplied by the caller, plus a text
            ' naming the table, so the listener can show where the failure happened.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LogFechamentoDiario", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' Writes the same failure, with the full exception, to the text error log under the
            ' "Sincronizacao" category.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes one LogDocumentoEmitidoECF row on the server. It uses the same lookup, flag, delete
    ''' and cleanup order as the method above, with a four-part key.
    ''' </summary>
    Private Function _excluirLogDocumentoEmitidoECFServidor(ByVal SincronizacaoBO As SincronizacaoBO,
                                          ByVal QtTotalDeRegistro As Integer,
                                          ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim objLogDocumentoEmitidoECFBP As New LogDocumentoEmitidoECFBP(ServidorBDados, usuarioVO)
            Dim objLogDocumentoEmitidoECFBO As New LogDocumentoEmitidoECFBO(objLogDocumentoEmitidoECFBP.BDados)

            ' Expects four parts in the order company, date, document id, action type. For
            ' example, "1;d;77;2" gives IdEmpresa "1", the date text "d", IdDocumentoEmitidoECF
            ' "77" and IdTipoAcaoDfe "2". Three or fewer parts fail at the index that is missing.
            Dim DsChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = DsChave(0)
            Dim DtLogDocumentoEmitidoECF As String = DsChave(1)
            Dim IdDocumentoEmitidoECF As String = DsChave(2)
            Dim IdTipoAcaoDfe As String = DsChave(3)

            ' The argument order must match the split order above. Swapping two of them would look
            ' up a different row or none.
            objLogDocumentoEmitidoECFBO = objLogDocumentoEmitidoECFBP._obter(IdEmpresa, DtLogDocumentoEmitidoECF, IdDocumentoEmitidoECF, IdTipoAcaoDfe)


            ' A missing row is treated as already deleted: nothing is excluded, but the sync entry
            ' is still removed.
            If Not objLogDocumentoEmitidoECFBO Is Nothing Then
                objLogDocumentoEmitidoECFBO.DefinirBDados(objLogDocumentoEmitidoECFBP.BDados)
                objLogDocumentoEmitidoECFBO._consultar()
                objLogDocumentoEmitidoECFBO.IcSincronizando = True
                objLogDocumentoEmitidoECFBO._excluir()
            End If

            ' Runs only when no exception occurred, so a delete error leaves the entry in place.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The progress text names LogDocumentoEmitidoECF so the listener can tell this failure
            ' apart from the other tables' handlers.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LogDocumentoEmitidoECF", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes one LmcEmAndamento row on the server, keyed by company, product code and date, in
    ''' that order.
    ''' </summary>
    Private Function _excluirLmcEmAndamentoServidor(ByVal SincronizacaoBO As SincronizacaoBO,
                                           ByVal QtTotalDeRegistro As Integer,
                                           ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim objLmcEmAndamentoBP As New LmcEmAndamentoBP(ServidorBDados, usuarioVO)
            Dim objLmcEmAndamentoBO As New LmcEmAndamentoBO(objLmcEmAndamentoBP.BDados)

            ' Three parts are required. Part 1 is the product code and part 2 the date text, so a
            ' key such as "4;1050;d" looks up product "1050" of company "4".
            Dim DsChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = DsChave(0)
            Dim CdProduto As String = DsChave(1)
            Dim DtLmc As String = DsChave(2)

            ' The product code stays a string here. Leading zeros in the key, such as "0105",
            ' reach the BP unchanged.
            objLmcEmAndamentoBO = objLmcEmAndamentoBP._obter(IdEmpresa, CdProduto, DtLmc)


            ' A null lookup result skips the delete and still counts as success.
            If Not objLmcEmAndamentoBO Is Nothing Then
                objLmcEmAndamentoBO.DefinirBDados(objLmcEmAndamentoBP.BDados)
                objLmcEmAndamentoBO._consultar()
                objLmcEmAndamentoBO.IcSincronizando = True
                objLmcEmAndamentoBO._excluir()
            End If

            ' Cleared only after a successful delete or an absent row. Exceptions above skip it.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LmcEmAndamento", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Deletes one Lmc row on the server. The key has the same three-part layout as LmcEmAndamento
    ''' (company, product, date), but the lookup and delete go through LmcBP and LmcBO instead.
    ''' </summary>
    Private Function _excluirLmcServidor(ByVal SincronizacaoBO As SincronizacaoBO,
                                           ByVal QtTotalDeRegistro As Integer,
                                           ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim objLmcBP As New LmcBP(ServidorBDados, usuarioVO)
            Dim objLmcBO As New LmcBO(objLmcBP.BDados)

            ' Because the layout matches the handler above, the same DsChave text would address
            ' the corresponding row in either table. Which table is hit depends only on which
            ' handler is called.
            Dim DsChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = DsChave(0)
            Dim CdProduto As String = DsChave(1)
            Dim DtLmc As String = DsChave(2)

            objLmcBO = objLmcBP._obter(IdEmpresa, CdProduto, DtLmc)


            ' Skips the delete when _obter finds nothing, and still falls through to removing the
            ' local entry.
            If Not objLmcBO Is Nothing Then
                objLmcBO.DefinirBDados(objLmcBP.BDados)
                objLmcBO._consultar()
                objLmcBO.IcSincronizando = True
                objLmcBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Any failure, including a short key, ends here with False, and the local entry is not
            ' removed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Lmc", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Deletes one Lembrete on the server, keyed by company and reminder id.
    ''' </summary>
    Private Function _excluirLembreteServidor(ByVal SincronizacaoBO As SincronizacaoBO,
                                           ByVal QtTotalDeRegistro As Integer,
                                           ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim objLembreteBP As New LembreteBP(ServidorBDados, usuarioVO)
            Dim objLembreteBO As New LembreteBO(objLembreteBP.BDados)

            ' Two parts: for example, "3;42" gives IdEmpresa "3" and IdLembrete "42". A key like
            ' "3;42;9" also works because the third part is never read.
            Dim DsChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = DsChave(0)
            Dim IdLembrete As String = DsChave(1)

            objLembreteBO = objLembreteBP._obter(IdEmpresa, IdLembrete)


            ' With no matching reminder, the method only clears the sync entry and returns True.
            If Not objLembreteBO Is Nothing Then
                objLembreteBO.DefinirBDados(objLembreteBP.BDados)
                objLembreteBO._consultar()
                objLembreteBO.IcSincronizando = True
                objLembreteBO._excluir()
            End If

            ' The local entry is removed after the server delete, so an exception from _excluir
            ' keeps it.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Lembrete", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Deletes one LayOutNotaFiscalSaida on the server. This key has no company part.
    ''' </summary>
    Private Function _excluirLayOutNotaFiscalSaidaServidor(ByVal SincronizacaoBO As SincronizacaoBO,
                                          ByVal QtTotalDeRegistro As Integer,
                                          ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim objLayOutNotaFiscalSaidaBP As New LayOutNotaFiscalSaidaBP(ServidorBDados, usuarioVO)
            Dim objLayOutNotaFiscalSaidaBO As New LayOutNotaFiscalSaidaBO(objLayOutNotaFiscalSaidaBP.BDados)

            ' Only part 0 is read, so even a DsChave with no semicolon works: "12" splits into a
            ' single part "12". An empty DsChave passes an empty id to _obter instead of throwing.
            Dim DsChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdLayoutNotaFiscalSaida As String = DsChave(0)

            objLayOutNotaFiscalSaidaBO = objLayOutNotaFiscalSaidaBP._obter(IdLayoutNotaFiscalSaida)


            ' The record goes through _consultar and gets the flag before _excluir, in the same
            ' order as the other handlers.
            If Not objLayOutNotaFiscalSaidaBO Is Nothing Then
                objLayOutNotaFiscalSaidaBO.DefinirBDados(objLayOutNotaFiscalSaidaBP.BDados)
                objLayOutNotaFiscalSaidaBO._consultar()
                objLayOutNotaFiscalSaidaBO.IcSincronizando = True
                objLayOutNotaFiscalSaidaBO._excluir()
            End If

            ' Removes the sync entry even when _obter returned Nothing.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LayOutNotaFiscalSaida", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes one LayoutCheque on the server, using a single-part key like the layout handler
    ''' above.
    ''' </summary>
    Private Function _excluirLayoutChequeServidor(ByVal SincronizacaoBO As SincronizacaoBO,
                                          ByVal QtTotalDeRegistro As Integer,
                                          ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim objLayoutChequeBP As New LayoutChequeBP(ServidorBDados, usuarioVO)
            Dim objLayoutChequeBO As New LayoutChequeBO(objLayoutChequeBP.BDados)

            ' Part 0 is the layout id. Any further parts are ignored.
            Dim DsChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdLayoutCheque As String = DsChave(0)

            objLayoutChequeBO = objLayoutChequeBP._obter(IdLayoutCheque)


            ' The delete only happens when _obter returns an object.
            If Not objLayoutChequeBO Is Nothing Then
                objLayoutChequeBO.DefinirBDados(objLayoutChequeBP.BDados)
                objLayoutChequeBO._consultar()
                objLayoutChequeBO.IcSincronizando = True
                objLayoutChequeBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Errors are reported with the table name LayoutCheque and the caller's progress
            ' counts.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LayoutCheque", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes one field entry of a LayOutNotaFiscalSaida on the server, keyed by layout id and
    ''' field name.
    ''' </summary>
    Private Function _excluirLayOutCamposNotaFiscalSaidaServidor(ByVal SincronizacaoBO As SincronizacaoBO,
                                           ByVal QtTotalDeRegistro As Integer,
                                           ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim objLayOutCamposNotaFiscalSaidaBP As New LayOutCamposNotaFiscalSaidaBP(ServidorBDados, usuarioVO)
            Dim objLayOutCamposNotaFiscalSaidaBO As New LayOutCamposNotaFiscalSaidaBO(objLayOutCamposNotaFiscalSaidaBP.BDados)

            ' Part 0 is the layout id and part 1 the field name. A field name containing a
            ' semicolon would be cut at that semicolon, because only part 1 is read.
            Dim DsChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdLayoutNotaFiscalSaida As String = DsChave(0)
            Dim DsNomeCampo As String = DsChave(1)

            ' The layout id comes first, matching the split order.
            objLayOutCamposNotaFiscalSaidaBO = objLayOutCamposNotaFiscalSaidaBP._obter(IdLayoutNotaFiscalSaida, DsNomeCampo)


            If Not objLayOutCamposNotaFiscalSaidaBO Is Nothing Then
                objLayOutCamposNotaFiscalSaidaBO.DefinirBDados(objLayOutCamposNotaFiscalSaidaBP.BDados)
                objLayOutCamposNotaFiscalSaidaBO._consultar()
                objLayOutCamposNotaFiscalSaidaBO.IcSincronizando = True
                objLayOutCamposNotaFiscalSaidaBO._excluir()
            End If

            ' Runs after the delete, or after finding no row.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LayOutCamposNotaFiscalSaida", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes one LanContaGerencialConsolidado on the server. It needs the longest key in this
    ''' region, five parts.
    ''' </summary>
    Private Function _excluirLanContaGerencialConsolidadoServidor(ByVal SincronizacaoBO As SincronizacaoBO,
                                         ByVal QtTotalDeRegistro As Integer,
                                         ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim objLanContaGerencialConsolidadoBP As New LanContaGerencialConsolidadoBP(ServidorBDados, usuarioVO)
            Dim objLanContaGerencialConsolidadoBO As New LanContaGerencialConsolidadoBO(objLanContaGerencialConsolidadoBP.BDados)

            ' Order is company, entry id, account id, year, month. For example, "1;8;30;Y;6"
            ' passes "Y" as NuAno and "6" as NuMes. Four or fewer parts fail at the first missing
            ' index.
            Dim DsChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = DsChave(0)
            Dim IdLanContaGerencialConsolidado As String = DsChave(1)
            Dim IdContaGerencialConsolidado As String = DsChave(2)
            Dim NuAno As String = DsChave(3)
            Dim NuMes As String = DsChave(4)

            ' Year and month are passed as text in the same order as split. Swapping them would
            ' address a different period.
            objLanContaGerencialConsolidadoBO = objLanContaGerencialConsolidadoBP._obter(IdEmpresa, IdLanContaGerencialConsolidado, IdContaGerencialConsolidado, NuAno, NuMes)


            ' No row means nothing to delete, and the call still returns True.
            If Not objLanContaGerencialConsolidadoBO Is Nothing Then
                objLanContaGerencialConsolidadoBO.DefinirBDados(objLanContaGerencialConsolidadoBP.BDados)
                objLanContaGerencialConsolidadoBO._consultar()
                objLanContaGerencialConsolidadoBO.IcSincronizando = True
                objLanContaGerencialConsolidadoBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' A short key or any delete failure is reported here and returns False.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LanContaGerencialConsolidado", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes one LanContaGerencial on the server. Its three-part key includes a branch (IdFilial)
    ''' between the company and the entry id.
    ''' </summary>
    Private Function _excluirLanContaGerencialServidor(ByVal SincronizacaoBO As SincronizacaoBO,
                                       ByVal QtTotalDeRegistro As Integer,
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim objLanContaGerencialBP As New LanContaGerencialBP(ServidorBDados, usuarioVO)
            Dim objLanContaGerencialBO As New LanContaGerencialBO(objLanContaGerencialBP.BDados)

            ' Order is company, branch, entry id. For example, "2;1;500" gives IdEmpresa "2",
            ' IdFilial "1" and IdLanContaGerencial "500".
            Dim DsChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = DsChave(0)
            Dim IdFilial As String = DsChave(1)
            Dim IdLanContaGerencial As String = DsChave(2)

            objLanContaGerencialBO = objLanContaGerencialBP._obter(IdEmpresa, IdFilial, IdLanContaGerencial)


            ' Excludes only an existing row. Otherwise the method goes straight to clearing the
            ' sync entry.
            If Not objLanContaGerencialBO Is Nothing Then
                objLanContaGerencialBO.DefinirBDados(objLanContaGerencialBP.BDados)
                objLanContaGerencialBO._consultar()
                objLanContaGerencialBO.IcSincronizando = True
                objLanContaGerencialBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LanContaGerencial", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes one LanCCPessoa on the server, keyed by company and entry id.
    ''' </summary>
    Private Function _excluirLanCCPessoaServidor(ByVal SincronizacaoBO As SincronizacaoBO,
                                          ByVal QtTotalDeRegistro As Integer,
                                          ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim objLanCCPessoaBP As New LanCCPessoaBP(ServidorBDados, usuarioVO)
            Dim objLanCCPessoaBO As New LanCCPessoaBO(objLanCCPessoaBP.BDados)

            ' Two parts are required. A key with no semicolon fails at DsChave(1).
            Dim DsChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = DsChave(0)
            Dim IdLanCCPessoa As String = DsChave(1)

            objLanCCPessoaBO = objLanCCPessoaBP._obter(IdEmpresa, IdLanCCPessoa)


            ' The flag is raised after _consultar and just before _excluir, as in the other
            ' handlers.
            If Not objLanCCPessoaBO Is Nothing Then
                objLanCCPessoaBO.DefinirBDados(objLanCCPessoaBP.BDados)
                objLanCCPessoaBO._consultar()
                objLanCCPessoaBO.IcSincronizando = True
                objLanCCPessoaBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LanCCPessoa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes one LanCcBancaria on the server, using the same two-part layout (company, entry id)
    ''' as LanCCPessoa.
    ''' </summary>
    Private Function _excluirLanCcBancariaServidor(ByVal SincronizacaoBO As SincronizacaoBO,
                                          ByVal QtTotalDeRegistro As Integer,
                                          ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim objLanCcBancariaBP As New LanCcBancariaBP(ServidorBDados, usuarioVO)
            Dim objLanCcBancariaBO As New LanCcBancariaBO(objLanCcBancariaBP.BDados)

            ' Part 0 is the company and part 1 the bank entry id. Extra parts are ignored.
            Dim DsChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = DsChave(0)
            Dim IdLanCcBancaria As String = DsChave(1)

            objLanCcBancariaBO = objLanCcBancariaBP._obter(IdEmpresa, IdLanCcBancaria)


            If Not objLanCcBancariaBO Is Nothing Then
                objLanCcBancariaBO.DefinirBDados(objLanCcBancariaBP.BDados)
                objLanCcBancariaBO._consultar()
                objLanCcBancariaBO.IcSincronizando = True
                objLanCcBancariaBO._excluir()
            End If

            ' Cleared only when nothing above threw.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LanCcBancaria", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes one LancamentoPontoProgramaFidelidade on the server, identified by a single id with
    ''' no company part.
    ''' </summary>
    Private Function _excluirLancamentoPontoProgramaFidelidadeServidor(ByVal SincronizacaoBO As SincronizacaoBO,
                                          ByVal QtTotalDeRegistro As Integer,
                                          ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim objLancamentoPontoProgramaFidelidadeBP As New LancamentoPontoProgramaFidelidadeBP(ServidorBDados, usuarioVO)
            Dim objLancamentoPontoProgramaFidelidadeBO As New LancamentoPontoProgramaFidelidadeBO(objLancamentoPontoProgramaFidelidadeBP.BDados)

            ' A DsChave without semicolons yields one part, which is all this handler reads.
            Dim DsChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdLancamentoPontoProgramaFidelidade As String = DsChave(0)

            objLancamentoPontoProgramaFidelidadeBO = objLancamentoPontoProgramaFidelidadeBP._obter(IdLancamentoPontoProgramaFidelidade)


            ' When the id is not found, the delete is skipped and the run continues as a success.
            If Not objLancamentoPontoProgramaFidelidadeBO Is Nothing Then
                objLancamentoPontoProgramaFidelidadeBO.DefinirBDados(objLancamentoPontoProgramaFidelidadeBP.BDados)
                objLancamentoPontoProgramaFidelidadeBO._consultar()
                objLancamentoPontoProgramaFidelidadeBO.IcSincronizando = True
                objLancamentoPontoProgramaFidelidadeBO._excluir()
            End If

            ' Removing the entry here marks this deletion as synchronized. A failure above leaves
            ' it in place and returns False instead.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LancamentoPontoProgramaFidelidade", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
#End Region

End Class
