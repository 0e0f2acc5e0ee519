' Deletes local database rows for synchronization entries that mark a record as removed, with one
' private function per table, all following the same sequence. Each function splits the entry's
' DsChave on semicolons into that table's key fields in a fixed order and looks the row up through
' the table's BP object. If the row is found, the function rebinds it to LocalBDados, reloads it
' with _Consultar, sets IcSincronizando and calls _Excluir. Only after that does it call
' _excluirSincronizacaoServidor with the entry's IdSincronizacao. Any exception is reported
' through the Andamento event with the ERRO state and the two progress counters, written to the
' text log, and turned into a False result instead of propagating.
Imports System.Data.Common
Imports System.Xml.Serialization
Imports BriviLio.Valor.Comum.BancoDeDadosServidor.VO
Imports BriviLio.Valor.Comum
Imports System.Runtime.Serialization.Formatters.Binary
Imports BriviLio.Valor.Comum.BancoDeDadosServidor.DAO
Imports System.ServiceModel
Imports BriviLio.Valor.Comum.BancoDeDadosServidor.Interfaces.DataContracts
Imports BriviLio.Valor.Comum.BancoDeDadosServidor.Interfaces.ServiceContracts
Imports BriviLio.Valor.Comum.BancoDeDadosServidor.Interfaces

Partial Public Class AtualizacaoBP


#Region "Processar Tabelas"


#Region "Exclusão Local"


#Region "Tabela InsumoProducao"
    ''' <summary>
    ''' Exclui Local os InsumoProducao da sincronização que estavam marcados para excluir.
    ''' 
    ''' </summary>
    Private Function _excluirInsumoProducaoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        ' After the assignments below, TabelaBP and TabelaLocalBP refer to the same instance, and
        ' TabelaBO ends up referring to whatever _Obter returned.
        Dim TabelaBP As InsumoProducaoBP
        Dim TabelaBO As InsumoProducaoBO
        Dim TabelaLocalBP As InsumoProducaoBP
        Dim TabelaLocalBO As InsumoProducaoBO

        Try
            TabelaBP = New InsumoProducaoBP(Me.LocalBDados, Me.usuarioVO)
            ' This new BO is replaced by the _Obter result a few lines down, so only the object
            ' returned by the lookup is ever reloaded and deleted.
            TabelaBO = New InsumoProducaoBO(Me.LocalBDados)

            ' DsChave must hold at least three semicolon-separated parts in the order shown below.
            ' For example, "12;40;2" gives Idnsumo "12", IdProducao "40" and Fase "2". Fewer parts
            ' make the index access throw and land in the Catch, so neither the local row nor the
            ' server entry is touched. Parts beyond the third are ignored, and a Nothing DsChave
            ' also throws here.
            Dim DSChavePrimaria() = SincronizacaoBO.DsChave.Split(CChar(";"))

            'Idnsumo;IdProducao;Fase
            Dim Idnsumo As String = DSChavePrimaria(0)
            Dim IdProducao As String = DSChavePrimaria(1)
            Dim Fase As String = DSChavePrimaria(2)

            TabelaLocalBP = TabelaBP
            ' All three key parts reach _Obter as strings, with no conversion, in the same order
            ' they were split.
            TabelaLocalBO = TabelaLocalBP._Obter(Idnsumo, IdProducao, Fase)

            TabelaBO = TabelaLocalBO
            ' A Nothing result means no matching local row exists. The deletion is skipped, but
            ' the method still removes the server entry and returns True, so an already-absent row
            ' counts as processed.
            If TabelaBO IsNot Nothing Then
                ' The object is rebound to the local database before it is reloaded and deleted,
                ' so both calls work against LocalBDados.
                TabelaBO.DefinirBDados(Me.LocalBDados)

                TabelaBO._Consultar()

                ' The flag is set after the reload and immediately before _Excluir, so the delete
                ' always runs with it set to True, whatever _Consultar loaded.
                TabelaBO.IcSincronizando = True

                TabelaBO._Excluir()
            End If

            'exclui a registro do servidor 
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            ' This is reached only when the split, the lookup, the optional local delete and the
            ' server-side removal all finished without throwing.
            Return True
        Catch ex As Exception
            ' The counters received from the caller are forwarded unchanged, so the reported
            ' progress stays at the record being processed. The second argument names the
            ' operation and table.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela InsumoProducao", ex.Message, Enumerador.AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The exception is not rethrown. If it came from the server-side removal, the local
            ' row has already been deleted by the time False is returned.
            Return False
        End Try
    End Function

#End Region

#Region "Tabela ImpostoFecombustiveis"
    ''' <summary>
    ''' Exclui Local os ImpostoFecombustiveis da sincronização que estavam marcados para excluir.
    ''' 
    ''' </summary>
    Private Function _excluirImpostoFecombustiveisLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TabelaBP As ImpostoFecombustiveisBP
        Dim TabelaBO As ImpostoFecombustiveisBO
        Dim TabelaLocalBP As ImpostoFecombustiveisBP
        Dim TabelaLocalBO As ImpostoFecombustiveisBO

        Try
            TabelaBP = New ImpostoFecombustiveisBP(Me.LocalBDados, Me.usuarioVO)
            TabelaBO = New ImpostoFecombustiveisBO(Me.LocalBDados)

            ' Two parts are read, Idimposto then Idcombustivel. For example, "3;15" yields
            ' Idimposto "3" and Idcombustivel "15". A key with no semicolon throws on index 1 and
            ' ends in the Catch with False.
            Dim DSChavePrimaria() = SincronizacaoBO.DsChave.Split(CChar(";"))

            'Idimposto;Idcombustivel
            Dim Idimposto As String = DSChavePrimaria(0)
            Dim Idcombustivel As String = DSChavePrimaria(1)

            TabelaLocalBP = TabelaBP
            ' _Obter takes the two string keys here. The BP created above is the one queried,
            ' since TabelaLocalBP is only another reference to it.
            TabelaLocalBO = TabelaLocalBP._Obter(Idimposto, Idcombustivel)

            TabelaBO = TabelaLocalBO
            ' When nothing is found locally, control skips straight to the server-side removal, so
            ' the sync entry is still consumed.
            If TabelaBO IsNot Nothing Then
                TabelaBO.DefinirBDados(Me.LocalBDados)

                TabelaBO._Consultar()

                ' Set between the reload and the delete, as in the other tables, so _Excluir sees
                ' it as True.
                TabelaBO.IcSincronizando = True

                TabelaBO._Excluir()
            End If

            'exclui a registro do servidor 
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Only the message text changes per table; the event arguments and log category are
            ' the same in every function here.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ImpostoFecombustiveis", ex.Message, Enumerador.AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

#End Region

#Region "Tabela Imposto"
    ''' <summary>
    ''' Exclui Local os Imposto da sincronização que estavam marcados para excluir.
    ''' 
    ''' </summary>
    Private Function _excluirImpostoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TabelaBP As ImpostoBP
        Dim TabelaBO As ImpostoBO
        Dim TabelaLocalBP As ImpostoBP
        Dim TabelaLocalBO As ImpostoBO

        Try
            TabelaBP = New ImpostoBP(Me.LocalBDados, Me.usuarioVO)
            TabelaBO = New ImpostoBO(Me.LocalBDados)

            ' The key is Idimposto followed by idEstado. For example, "7;35" gives Idimposto "7"
            ' and idEstado "35". Any third part is ignored.
            Dim DSChavePrimaria() = SincronizacaoBO.DsChave.Split(CChar(";"))

            'Idimposto;idEstado
            Dim Idimposto As String = DSChavePrimaria(0)
            Dim idEstado As String = DSChavePrimaria(1)

            TabelaLocalBP = TabelaBP
            ' The two parts are passed in split order, and swapping them would look up a different
            ' row.
            TabelaLocalBO = TabelaLocalBP._Obter(Idimposto, idEstado)

            TabelaBO = TabelaLocalBO
            ' Without a local match, no delete runs, yet the function still returns True after the
            ' server call.
            If TabelaBO IsNot Nothing Then
                TabelaBO.DefinirBDados(Me.LocalBDados)

                TabelaBO._Consultar()

                TabelaBO.IcSincronizando = True

                ' The deletion uses the object just reloaded from LocalBDados, not the one
                ' constructed at the start of the Try.
                TabelaBO._Excluir()
            End If

            'exclui a registro do servidor 
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' A failure at any step, including the split, is reported here before the method
            ' returns False.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Imposto", ex.Message, Enumerador.AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

#End Region

#Region "Tabela ImportacaoXMLItem"
    ''' <summary>
    ''' Exclui Local os ImportacaoXMLItem da sincronização que estavam marcados para excluir.
    ''' 
    ''' </summary>
    Private Function _excluirImportacaoXMLItemLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TabelaBP As ImportacaoXMLItemBP
        Dim TabelaBO As ImportacaoXMLItemBO
        Dim TabelaLocalBP As ImportacaoXMLItemBP
        Dim TabelaLocalBO As ImportacaoXMLItemBO

        Try
            TabelaBP = New ImportacaoXMLItemBP(Me.LocalBDados, Me.usuarioVO)
            TabelaBO = New ImportacaoXMLItemBO(Me.LocalBDados)

            ' Three parts are read: IdImportacaoXML, AliquotaICMS and IdItem. For example,
            ' "101;18;4" maps to "101", "18" and "4". AliquotaICMS is passed as the raw text
            ' between the semicolons, with no numeric parsing.
            Dim DSChavePrimaria() = SincronizacaoBO.DsChave.Split(CChar(";"))

            'IdImportacaoXML;AliquotaICMS;IdItem
            Dim IdImportacaoXML As String = DSChavePrimaria(0)
            Dim AliquotaICMS As String = DSChavePrimaria(1)
            Dim IdItem As String = DSChavePrimaria(2)

            TabelaLocalBP = TabelaBP
            ' The lookup needs all three parts, because the first two alone identify the
            ' ImportacaoXML row handled by the next function.
            TabelaLocalBO = TabelaLocalBP._Obter(IdImportacaoXML, AliquotaICMS, IdItem)

            TabelaBO = TabelaLocalBO
            ' A Nothing lookup result skips the local delete but not the server-side removal.
            If TabelaBO IsNot Nothing Then
                TabelaBO.DefinirBDados(Me.LocalBDados)

                TabelaBO._Consultar()

                ' As elsewhere, the flag is set after _Consultar so the reload comes before it and
                ' the delete comes after it.
                TabelaBO.IcSincronizando = True

                TabelaBO._Excluir()
            End If

            'exclui a registro do servidor 
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Progress counters pass through unchanged. Only the message text identifies this
            ' table.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ImportacaoXMLItem", ex.Message, Enumerador.AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

#End Region

#Region "Tabela ImportacaoXML"
    ''' <summary>
    ''' Exclui Local os ImportacaoXML da sincronização que estavam marcados para excluir.
    ''' 
    ''' </summary>
    Private Function _excluirImportacaoXMLLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TabelaBP As ImportacaoXMLBP
        Dim TabelaBO As ImportacaoXMLBO
        Dim TabelaLocalBP As ImportacaoXMLBP
        Dim TabelaLocalBO As ImportacaoXMLBO

        Try
            TabelaBP = New ImportacaoXMLBP(Me.LocalBDados, Me.usuarioVO)
            TabelaBO = New ImportacaoXMLBO(Me.LocalBDados)

            ' The key is IdImportacaoXML then AliquotaICMS, which are the first two fields of the
            ' ImportacaoXMLItem key above. For example, "101;18" gives "101" and "18".
            Dim DSChavePrimaria() = SincronizacaoBO.DsChave.Split(CChar(";"))

            'IdImportacaoXML;AliquotaICMS
            Dim IdImportacaoXML As String = DSChavePrimaria(0)
            Dim AliquotaICMS As String = DSChavePrimaria(1)

            TabelaLocalBP = TabelaBP
            ' Only two parts are used, so a DsChave carrying a third part still resolves to the
            ' same row.
            TabelaLocalBO = TabelaLocalBP._Obter(IdImportacaoXML, AliquotaICMS)

            TabelaBO = TabelaLocalBO
            ' If no local row matches, the entry is still cleared on the server and True is
            ' returned.
            If TabelaBO IsNot Nothing Then
                TabelaBO.DefinirBDados(Me.LocalBDados)

                TabelaBO._Consultar()

                TabelaBO.IcSincronizando = True

                ' The delete runs against LocalBDados, which was set on this object just before
                ' the reload.
                TabelaBO._Excluir()
            End If

            'exclui a registro do servidor 
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' An exception thrown by _excluirSincronizacaoServidor is also caught here, after the
            ' local row is gone.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ImportacaoXML", ex.Message, Enumerador.AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

#End Region

#Region "Tabela IdentificacaoECF"
    ''' <summary>
    ''' Exclui Local os IdentificacaoECF da sincronização que estavam marcados para excluir.
    ''' 
    ''' </summary>
    Private Function _excluirIdentificacaoECFLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TabelaBP As IdentificacaoECFBP
        Dim TabelaBO As IdentificacaoECFBO
        Dim TabelaLocalBP As IdentificacaoECFBP
        Dim TabelaLocalBO As IdentificacaoECFBO

        Try
            TabelaBP = New IdentificacaoECFBP(Me.LocalBDados, Me.usuarioVO)
            TabelaBO = New IdentificacaoECFBO(Me.LocalBDados)

            ' Three parts are read in the order empresaPrincipal, empresaLogada, ModeloECF. For
            ' example, "1;2;X" maps them to "1", "2" and "X". Two parts or fewer make index 2
            ' throw.
            Dim DSChavePrimaria() = SincronizacaoBO.DsChave.Split(CChar(";"))

            'empresaPrincipal;empresaLogada;ModeloECF
            Dim empresaPrincipal As String = DSChavePrimaria(0)
            Dim empresaLogada As String = DSChavePrimaria(1)
            Dim ModeloECF As String = DSChavePrimaria(2)

            TabelaLocalBP = TabelaBP
            ' The three values go to _Obter in split order, as strings.
            TabelaLocalBO = TabelaLocalBP._Obter(empresaPrincipal, empresaLogada, ModeloECF)

            TabelaBO = TabelaLocalBO
            ' A missing local row only skips the deletion, and the method proceeds to the server
            ' call.
            If TabelaBO IsNot Nothing Then
                TabelaBO.DefinirBDados(Me.LocalBDados)

                TabelaBO._Consultar()

                ' The flag is placed after the reload and right before the delete.
                TabelaBO.IcSincronizando = True

                TabelaBO._Excluir()
            End If

            'exclui a registro do servidor 
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' This reports the failure with the caller's counters and the ERRO state, and the next
            ' lines log it and return False.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela IdentificacaoECF", ex.Message, Enumerador.AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

#End Region

#Region "Tabela IdentificacaoDoCliente"
    ''' <summary>
    ''' Exclui Local os IdentificacaoDoCliente da sincronização que estavam marcados para excluir.
    ''' 
    ''' </summary>
    Private Function _excluirIdentificacaoDoClienteLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TabelaBP As IdentificacaoDoClienteBP
        Dim TabelaBO As IdentificacaoDoClienteBO
        Dim TabelaLocalBP As IdentificacaoDoClienteBP
        Dim TabelaLocalBO As IdentificacaoDoClienteBO

        Try
            TabelaBP = New IdentificacaoDoClienteBP(Me.LocalBDados, Me.usuarioVO)
            TabelaBO = New IdentificacaoDoClienteBO(Me.LocalBDados)

            ' The key order is empresaLogado, Cliente, TipoCliente. For example, "1;250;F" gives
            ' "1", "250" and "F". A key with fewer than three parts throws and is handled by the
            ' Catch.
            Dim DSChavePrimaria() = SincronizacaoBO.DsChave.Split(CChar(";"))

            'empresaLogado;Cliente;TipoCliente
            Dim empresaLogado As String = DSChavePrimaria(0)
            Dim Cliente As String = DSChavePrimaria(1)
            Dim TipoCliente As String = DSChavePrimaria(2)

            TabelaLocalBP = TabelaBP
            ' All three parts are required by this _Obter overload, and extra trailing parts are
            ' never read.
            TabelaLocalBO = TabelaLocalBP._Obter(empresaLogado, Cliente, TipoCliente)

            TabelaBO = TabelaLocalBO
            ' When nothing matches locally, the server entry is still removed and True is
            ' returned.
            If TabelaBO IsNot Nothing Then
                TabelaBO.DefinirBDados(Me.LocalBDados)

                TabelaBO._Consultar()

                TabelaBO.IcSincronizando = True

                ' This deletes through the object loaded from LocalBDados, with IcSincronizando
                ' already True.
                TabelaBO._Excluir()
            End If

            'exclui a registro do servidor 
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The error text names this table, while the counters are forwarded as received.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela IdentificacaoDoCliente", ex.Message, Enumerador.AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

#End Region

#Region "Tabela HorarioTrabalho"
    ''' <summary>
    ''' Exclui Local os HorarioTrabalho da sincronização que estavam marcados para excluir.
    ''' 
    ''' </summary>
    Private Function _excluirHorarioTrabalhoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TabelaBP As HorarioTrabalhoBP
        Dim TabelaBO As HorarioTrabalhoBO
        Dim TabelaLocalBP As HorarioTrabalhoBP
        Dim TabelaLocalBO As HorarioTrabalhoBO

        Try
            TabelaBP = New HorarioTrabalhoBP(Me.LocalBDados, Me.usuarioVO)
            TabelaBO = New HorarioTrabalhoBO(Me.LocalBDados)

            ' Two parts, IdempresaLogada then IdHorarioTrabalho. For example, "1;6" yields "1" and
            ' "6". A single part throws on index 1.
            Dim DSChavePrimaria() = SincronizacaoBO.DsChave.Split(CChar(";"))

            'IdempresaLogada;IdHorarioTrabalho
            Dim IdempresaLogada As String = DSChavePrimaria(0)
            Dim IdHorarioTrabalho As String = DSChavePrimaria(1)

            TabelaLocalBP = TabelaBP
            ' The two key strings are passed in split order.
            TabelaLocalBO = TabelaLocalBP._Obter(IdempresaLogada, IdHorarioTrabalho)

            TabelaBO = TabelaLocalBO
            ' A Nothing result skips only the local delete.
            If TabelaBO IsNot Nothing Then
                TabelaBO.DefinirBDados(Me.LocalBDados)

                TabelaBO._Consultar()

                ' The flag is set after the reload so that _Excluir runs with it True.
                TabelaBO.IcSincronizando = True

                TabelaBO._Excluir()
            End If

            'exclui a registro do servidor 
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Any failure is reported here with ERRO before logging and returning False.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela HorarioTrabalho", ex.Message, Enumerador.AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

#End Region

#Region "Tabela HistoricoChequeTroco"
    ''' <summary>
    ''' Exclui Local os HistoricoChequeTroco da sincronização que estavam marcados para excluir.
    ''' 
    ''' </summary>
    Private Function _excluirHistoricoChequeTrocoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TabelaBP As HistoricoChequeTrocoBP
        Dim TabelaBO As HistoricoChequeTrocoBO
        Dim TabelaLocalBP As HistoricoChequeTrocoBP
        Dim TabelaLocalBO As HistoricoChequeTrocoBO

        Try
            TabelaBP = New HistoricoChequeTrocoBP(Me.LocalBDados, Me.usuarioVO)
            TabelaBO = New HistoricoChequeTrocoBO(Me.LocalBDados)

            ' Three parts: IdempresaLogado, IdChequeTroco, IdHistoricoChequeTroco. For example,
            ' "1;30;2" gives "1", "30" and "2". Missing parts throw before any database work
            ' starts.
            Dim DSChavePrimaria() = SincronizacaoBO.DsChave.Split(CChar(";"))

            'IdempresaLogado;IdChequeTroco;IdHistoricoChequeTroco
            Dim IdempresaLogado As String = DSChavePrimaria(0)
            Dim IdChequeTroco As String = DSChavePrimaria(1)
            Dim IdHistoricoChequeTroco As String = DSChavePrimaria(2)

            TabelaLocalBP = TabelaBP
            ' The lookup takes all three strings in split order.
            TabelaLocalBO = TabelaLocalBP._Obter(IdempresaLogado, IdChequeTroco, IdHistoricoChequeTroco)

            TabelaBO = TabelaLocalBO
            ' If no local row matches, the deletion is skipped and the server entry is still
            ' removed.
            If TabelaBO IsNot Nothing Then
                TabelaBO.DefinirBDados(Me.LocalBDados)

                TabelaBO._Consultar()

                TabelaBO.IcSincronizando = True

                ' The delete happens after rebinding, reloading and setting the flag, which is the
                ' same order as every other table.
                TabelaBO._Excluir()
            End If

            'exclui a registro do servidor 
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The caller's counters pass through unchanged in the error event.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela HistoricoChequeTroco", ex.Message, Enumerador.AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

#End Region

#Region "Tabela Haver"
    ''' <summary>
    ''' Exclui Local os Haver da sincronização que estavam marcados para excluir.
    ''' 
    ''' </summary>
    Private Function _excluirHaverLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TabelaBP As HaverBP
        Dim TabelaBO As HaverBO
        Dim TabelaLocalBP As HaverBP
        Dim TabelaLocalBO As HaverBO

        Try
            TabelaBP = New HaverBP(Me.LocalBDados, Me.usuarioVO)
            TabelaBO = New HaverBO(Me.LocalBDados)

            ' Two parts: IdempresaLogado then IdHaver. For example, "1;77" gives "1" and "77".
            Dim DSChavePrimaria() = SincronizacaoBO.DsChave.Split(CChar(";"))

            'IdempresaLogado;IdHaver
            Dim IdempresaLogado As String = DSChavePrimaria(0)
            Dim IdHaver As String = DSChavePrimaria(1)

            TabelaLocalBP = TabelaBP
            ' Both key strings are passed as read, with no conversion.
            TabelaLocalBO = TabelaLocalBP._Obter(IdempresaLogado, IdHaver)

            TabelaBO = TabelaLocalBO
            ' A missing row is treated as already deleted, and processing continues to the server
            ' call.
            If TabelaBO IsNot Nothing Then
                TabelaBO.DefinirBDados(Me.LocalBDados)

                TabelaBO._Consultar()

                TabelaBO.IcSincronizando = True

                ' This runs with IcSincronizando set to True just before it.
                TabelaBO._Excluir()
            End If

            'exclui a registro do servidor 
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' If the split, lookup, delete or server call throws, the error is reported here and
            ' False is returned.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Haver", ex.Message, Enumerador.AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

#End Region

#Region "Tabela GrupoTributacaoPIS"
    ''' <summary>
    ''' Exclui Local os GrupoTributacaoPIS da sincronização que estavam marcados para excluir.
    ''' 
    ''' </summary>
    Private Function _excluirGrupoTributacaoPISLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TabelaBP As GrupoTributacaoPISBP
        Dim TabelaBO As GrupoTributacaoPISBO
        Dim TabelaLocalBP As GrupoTributacaoPISBP
        Dim TabelaLocalBO As GrupoTributacaoPISBO

        Try
            TabelaBP = New GrupoTributacaoPISBP(Me.LocalBDados, Me.usuarioVO)
            TabelaBO = New GrupoTributacaoPISBO(Me.LocalBDados)

            ' Only the first part is used. A DsChave without a semicolon is taken whole, and with
            ' "9;1" only "9" reaches _Obter.
            Dim DSChavePrimaria() = SincronizacaoBO.DsChave.Split(CChar(";"))

            'IdGrupoTributacaoPIS
            Dim IdGrupoTributacaoPIS As String = DSChavePrimaria(0)

            TabelaLocalBP = TabelaBP
            ' This is a single-key lookup with the string passed unconverted.
            TabelaLocalBO = TabelaLocalBP._Obter(IdGrupoTributacaoPIS)

            TabelaBO = TabelaLocalBO
            ' With no local match, the server entry is still cleared and True is returned.
            If TabelaBO IsNot Nothing Then
                TabelaBO.DefinirBDados(Me.LocalBDados)

                TabelaBO._Consultar()

                TabelaBO.IcSincronizando = True

                ' The delete uses the reloaded object with the flag already set.
                TabelaBO._Excluir()
            End If

            'exclui a registro do servidor 
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The error path is the same as for the multi-key tables, with only the table name in
            ' the message differing.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela GrupoTributacaoPIS", ex.Message, Enumerador.AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

#End Region

#Region "Tabela GrupoTipoRecebimento"
    ''' <summary>
    ''' Exclui Local os GrupoTipoRecebimento da sincronização que estavam marcados para excluir.
    ''' 
    ''' </summary>
    Private Function _excluirGrupoTipoRecebimentoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TabelaBP As GrupoTipoRecebimentoBP
        Dim TabelaBO As GrupoTipoRecebimentoBO
        Dim TabelaLocalBP As GrupoTipoRecebimentoBP
        Dim TabelaLocalBO As GrupoTipoRecebimentoBO

        Try
            TabelaBP = New GrupoTipoRecebimentoBP(Me.LocalBDados, Me.usuarioVO)
            TabelaBO = New GrupoTipoRecebimentoBO(Me.LocalBDados)

            ' A single key part is read from index 0. For example, "4" or "4;x" both give "4", and
            ' any further parts are ignored.
            Dim DSChavePrimaria() = SincronizacaoBO.DsChave.Split(CChar(";"))

            'IdGrupoTipoRecebimento
            Dim IdGrupoTipoRecebimento As String = DSChavePrimaria(0)

            TabelaLocalBP = TabelaBP
            ' The lookup uses the one key string.
            TabelaLocalBO = TabelaLocalBP._Obter(IdGrupoTipoRecebimento)

            TabelaBO = TabelaLocalBO
            ' No local row means no delete, but the method still returns True after the server
            ' call.
            If TabelaBO IsNot Nothing Then
                TabelaBO.DefinirBDados(Me.LocalBDados)

                TabelaBO._Consultar()

                TabelaBO.IcSincronizando = True

                ' This follows the same rebind, reload, flag and delete order.
                TabelaBO._Excluir()
            End If

            'exclui a registro do servidor 
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Failures report the caller's counters and return False.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela GrupoTipoRecebimento", ex.Message, Enumerador.AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

#End Region

#Region "Tabela GrupoProdutoTef"
    ''' <summary>
    ''' Exclui Local os GrupoProdutoTef da sincronização que estavam marcados para excluir.
    ''' 
    ''' </summary>
    Private Function _excluirGrupoProdutoTefLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TabelaBP As GrupoProdutoTefBP
        Dim TabelaBO As GrupoProdutoTefBO
        Dim TabelaLocalBP As GrupoProdutoTefBP
        Dim TabelaLocalBO As GrupoProdutoTefBO

        Try
            TabelaBP = New GrupoProdutoTefBP(Me.LocalBDados, Me.usuarioVO)
            TabelaBO = New GrupoProdutoTefBO(Me.LocalBDados)

            ' Only index 0 is read. For example, "12" gives Id "12", and a Nothing DsChave throws
            ' before the lookup.
            Dim DSChavePrimaria() = SincronizacaoBO.DsChave.Split(CChar(";"))

            'Id
            Dim Id As String = DSChavePrimaria(0)

            TabelaLocalBP = TabelaBP
            ' Single-key lookup through the same BP instance created above.
            TabelaLocalBO = TabelaLocalBP._Obter(Id)

            TabelaBO = TabelaLocalBO
            ' A Nothing result skips the delete, and the sync entry is still removed.
            If TabelaBO IsNot Nothing Then
                TabelaBO.DefinirBDados(Me.LocalBDados)

                TabelaBO._Consultar()

                TabelaBO.IcSincronizando = True

                ' The delete runs against LocalBDados with IcSincronizando set to True.
                TabelaBO._Excluir()
            End If

            'exclui a registro do servidor 
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Errors here are reported with the table name GrupoProdutoTef.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela GrupoProdutoTef", ex.Message, Enumerador.AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

#End Region

#Region "Tabela GrupoProduto"
    ''' <summary>
    ''' Exclui Local os GrupoProduto da sincronização que estavam marcados para excluir.
    ''' 
    ''' </summary>
    Private Function _excluirGrupoProdutoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim TabelaBP As GrupoProdutoBP
        Dim TabelaBO As GrupoProdutoBO
        Dim TabelaLocalBP As GrupoProdutoBP
        Dim TabelaLocalBO As GrupoProdutoBO

        Try
            TabelaBP = New GrupoProdutoBP(Me.LocalBDados, Me.usuarioVO)
            TabelaBO = New GrupoProdutoBO(Me.LocalBDados)

            ' Only the first part is the key. For example, "8;5" uses just "8".
            Dim DSChavePrimaria() = SincronizacaoBO.DsChave.Split(CChar(";"))

            'Id
            Dim Id As String = DSChavePrimaria(0)

            TabelaLocalBP = TabelaBP
            ' The single Id string goes to _Obter unchanged.
            TabelaLocalBO = TabelaLocalBP._Obter(Id)

            TabelaBO = TabelaLocalBO
            ' When the row is absent locally, the server entry is removed anyway and True is
            ' returned.
            If TabelaBO IsNot Nothing Then
                TabelaBO.DefinirBDados(Me.LocalBDados)

                TabelaBO._Consultar()

                TabelaBO.IcSincronizando = True

                ' The same ordered steps as every function above run here before the server-side
                ' removal.
                TabelaBO._Excluir()
            End If

            'exclui a registro do servidor 
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The error is reported with the caller's counters, then logged, and the method
            ' returns False.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela GrupoProduto", ex.Message, Enumerador.AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

#End Region


#End Region

#End Region


End Class
