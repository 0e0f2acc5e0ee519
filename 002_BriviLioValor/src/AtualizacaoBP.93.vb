Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador

Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' Applies one server-side BrindeConcedido deletion to the local database, then removes the
    ''' sync record. The two counters are used only for the error event.
    ''' </summary>
    Private Function _excluirBrindeConcedidoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim chaveSeparada As String()
        Dim BrindeConcedidoBO As BrindeConcedidoBO
        Dim BrindeConcedidoBP As BrindeConcedidoBP
        Dim idSufixoId, idBrinde As String

        Try

            'Criamos as instâncias das classes
            BrindeConcedidoBP = New BrindeConcedidoBP(LocalBDados, usuarioVO)
            'Cria o objeto de negócio
            BrindeConcedidoBO = New BrindeConcedidoBO(LocalBDados)

            'Como no servidor estão todas as tabelas, o campo DsChave para consultar um registro na tabela BrindeConcedido consulta a PK que é Sufixo.Id, BrindeConcedido.Id
            chaveSeparada = SincronizacaoBO.DsChave.Split(";")
            ' DsChave is split on the semicolon with no trimming, and any parts after the
            ' second are ignored. "3;15" gives idSufixoId "3" and idBrinde "15". A key without
            ' a semicolon makes chaveSeparada(1) throw, the Catch reports it and the server
            ' record stays in place.
            idSufixoId = chaveSeparada(0)
            idBrinde = chaveSeparada(1)

            BrindeConcedidoBO = BrindeConcedidoBP._obter(idSufixoId, idBrinde)
            ' When _obter gives Nothing there is nothing to delete locally, yet the server
            ' sync record is still removed and True returned. A key already deleted here, or
            ' never present, therefore counts as done.
            If BrindeConcedidoBO IsNot Nothing Then
                'Apaga o registro local
                BrindeConcedidoBO.DefinirBDados(LocalBDados)
                ' DefinirBDados comes first, so the reload and the delete both run against
                ' LocalBDados.
                BrindeConcedidoBO._consultar()
                ' Set just before _excluir so the delete runs with it on. Setting it after
                ' _excluir would not reach this delete.
                BrindeConcedidoBO.IcSincronizando = True
                BrindeConcedidoBO._excluir()
            End If

            'Após a sincronização com o banco local, o registro é removido do banco remoto
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            ' The local delete runs before the server record is removed. If _excluir throws,
            ' the sync record stays on the server. If only the server removal throws, the
            ' local row is already gone but False is still returned.
            Return True
        Catch erro As Exception
            ' Split, lookup, delete and server removal failures all land here. The event
            ' carries the processed count, the table label and the message, and then the full
            ' exception goes to the text log. An exception thrown by an Andamento handler
            ' leaves this method and skips the log.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela BrindeConcedido", erro.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", erro.Message, erro)
            ' False tells the caller this sync record was not finished. It is still on the
            ' server unless only the removal step failed after it had been sent.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow as _excluirBrindeConcedidoLocal for Brinde, with the same two-part key and the
    ''' same handling of a missing local row.
    ''' </summary>
    Private Function _excluirBrindeLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim chaveSeparada As String()
        Dim BrindeBO As BrindeBO
        Dim BrindeBP As BrindeBP
        Dim idSufixoId, idBrinde As String

        Try

            'Criamos as instâncias das classes
            BrindeBP = New BrindeBP(LocalBDados, usuarioVO)
            'Cria o objeto de negócio
            BrindeBO = New BrindeBO(LocalBDados)

            'Como no servidor estão todas as tabelas, o campo DsChave para consultar um registro na tabela Brinde consulta a PK que é Sufixo.Id, Brinde.Id
            chaveSeparada = SincronizacaoBO.DsChave.Split(";")
            ' "3;15" gives idSufixoId "3" and idBrinde "15". Fewer than two parts throws at
            ' chaveSeparada(1).
            idSufixoId = chaveSeparada(0)
            idBrinde = chaveSeparada(1)

            BrindeBO = BrindeBP._obter(idSufixoId, idBrinde)
            ' Missing locally still leads to removing the sync record and returning True.
            If BrindeBO IsNot Nothing Then
                'Apaga o registro local
                BrindeBO.DefinirBDados(LocalBDados)
                BrindeBO._consultar()
                BrindeBO.IcSincronizando = True
                BrindeBO._excluir()
            End If

            'Após a sincronização com o banco local, o registro é removido do banco remoto
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch erro As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Brinde", erro.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", erro.Message, erro)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for Bomba, keyed by suffix and Bomba id.
    ''' </summary>
    Private Function _excluirBombaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim chaveSeparada As String()
        Dim BombaBO As BombaBO
        Dim BombaBP As BombaBP
        Dim idSufixoId, idBomba As String

        Try

            'Criamos as instâncias das classes
            BombaBP = New BombaBP(LocalBDados, usuarioVO)
            'Cria o objeto de negócio
            BombaBO = New BombaBO(LocalBDados)

            'Como no servidor estão todas as tabelas, o campo DsChave para consultar um registro na tabela Bomba consulta a PK que é Sufixo.Id, Bomba.Id
            chaveSeparada = SincronizacaoBO.DsChave.Split(";")
            ' The order of the parts is fixed: suffix first, Bomba id second, matching the
            ' argument order of _obter.
            idSufixoId = chaveSeparada(0)
            idBomba = chaveSeparada(1)

            BombaBO = BombaBP._obter(idSufixoId, idBomba)
            If BombaBO IsNot Nothing Then
                'Apaga o registro local
                BombaBO.DefinirBDados(LocalBDados)
                BombaBO._consultar()
                BombaBO.IcSincronizando = True
                BombaBO._excluir()
            End If

            'Após a sincronização com o banco local, o registro é removido do banco remoto
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch erro As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Bomba", erro.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", erro.Message, erro)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for Boleto, keyed by suffix and Boleto id.
    ''' </summary>
    Private Function _excluirBoletoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim chaveSeparada As String()
        Dim BoletoBO As BoletoBO
        Dim BoletoBP As BoletoBP
        Dim idSufixoId, idBoleto As String

        Try

            'Criamos as instâncias das classes
            BoletoBP = New BoletoBP(LocalBDados, usuarioVO)
            'Cria o objeto de negócio
            BoletoBO = New BoletoBO(LocalBDados)

            'Como no servidor estão todas as tabelas, o campo DsChave para consultar um registro na tabela Boleto consulta a PK que é Sufixo.Id, Boleto.Id
            chaveSeparada = SincronizacaoBO.DsChave.Split(";")
            ' A DsChave with only one part throws here, so the Boleto sync record is kept on
            ' the server.
            idSufixoId = chaveSeparada(0)
            idBoleto = chaveSeparada(1)

            BoletoBO = BoletoBP._obter(idSufixoId, idBoleto)
            If BoletoBO IsNot Nothing Then
                'Apaga o registro local
                BoletoBO.DefinirBDados(LocalBDados)
                BoletoBO._consultar()
                BoletoBO.IcSincronizando = True
                BoletoBO._excluir()
            End If

            'Após a sincronização com o banco local, o registro é removido do banco remoto
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch erro As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Boleto", erro.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", erro.Message, erro)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for Bico. The first part is the fuel suffix, not a general Sufixo id.
    ''' </summary>
    Private Function _excluirBicoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim chaveSeparada As String()
        Dim BicoBO As BicoBO
        Dim BicoBP As BicoBP
        Dim idSufixoCombustivel, idBico As String

        Try

            'Criamos as instâncias das classes
            BicoBP = New BicoBP(LocalBDados, usuarioVO)
            'Cria o objeto de negócio
            BicoBO = New BicoBO(LocalBDados)

            'Como no servidor estão todas as tabelas, o campo DsChave para consultar um registro na tabela Bico consulta a PK que é SufixoCombustivel, Bico
            chaveSeparada = SincronizacaoBO.DsChave.Split(";")
            ' "2;7" gives idSufixoCombustivel "2" and idBico "7". Swapping the parts would
            ' look up a different nozzle.
            idSufixoCombustivel = chaveSeparada(0)
            idBico = chaveSeparada(1)

            BicoBO = BicoBP._obter(idSufixoCombustivel, idBico)
            If BicoBO IsNot Nothing Then
                'Apaga o registro local
                BicoBO.DefinirBDados(LocalBDados)
                BicoBO._consultar()
                BicoBO.IcSincronizando = True
                BicoBO._excluir()
            End If

            'Após a sincronização com o banco local, o registro é removido do banco remoto
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch erro As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Bico", erro.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", erro.Message, erro)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for BandeiraCartaoEDI, which has a single-part key.
    ''' </summary>
    Private Function _excluirBandeiraCartaoEDILocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim chaveSeparada As String()
        Dim BandeiraCartaoEDIBO As BandeiraCartaoEDIBO
        Dim BandeiraCartaoEDIBP As BandeiraCartaoEDIBP
        Dim idBandeiraCartao As String

        Try

            'Criamos as instâncias das classes
            BandeiraCartaoEDIBP = New BandeiraCartaoEDIBP(LocalBDados, usuarioVO)
            'Cria o objeto de negócio
            BandeiraCartaoEDIBO = New BandeiraCartaoEDIBO(LocalBDados)

            'Como no servidor estão todas as tabelas, o campo DsChave para consultar um registro na tabela BandeiraCartaoEDI consulta a PK que é BandeiraCartao
            chaveSeparada = SincronizacaoBO.DsChave.Split(";")
            ' Only the first part is read, so a DsChave with no semicolon is valid here. An
            ' empty DsChave still splits into one empty part and reaches _obter instead of
            ' failing at the split.
            idBandeiraCartao = chaveSeparada(0)

            BandeiraCartaoEDIBO = BandeiraCartaoEDIBP._obter(idBandeiraCartao)
            If BandeiraCartaoEDIBO IsNot Nothing Then
                'Apaga o registro local
                BandeiraCartaoEDIBO.DefinirBDados(LocalBDados)
                BandeiraCartaoEDIBO._consultar()
                BandeiraCartaoEDIBO.IcSincronizando = True
                BandeiraCartaoEDIBO._excluir()
            End If

            'Após a sincronização com o banco local, o registro é removido do banco remoto
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch erro As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela BandeiraCartaoEDI", erro.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", erro.Message, erro)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for BandeiraCartaoContratoEDI, which needs a four-part key.
    ''' </summary>
    Private Function _excluirBandeiraCartaoContratoEDILocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim chaveSeparada As String()
        Dim BandeiraCartaoContratoEDIBO As BandeiraCartaoContratoEDIBO
        Dim BandeiraCartaoContratoEDIBP As BandeiraCartaoContratoEDIBP
        Dim cdEmpresa, cdBandeira, nuContrato, cdConta As String

        Try

            'Criamos as instâncias das classes
            BandeiraCartaoContratoEDIBP = New BandeiraCartaoContratoEDIBP(LocalBDados, usuarioVO)
            'Cria o objeto de negócio
            BandeiraCartaoContratoEDIBO = New BandeiraCartaoContratoEDIBO(LocalBDados)

            'Como no servidor estão todas as tabelas, o campo DsChave para consultar um registro na tabela BandeiraCartaoContratoEDI consulta a PK que é Empresa, Bandeira, Contrato, Conta
            chaveSeparada = SincronizacaoBO.DsChave.Split(";")
            ' "1;2;3;4" gives cdEmpresa "1", cdBandeira "2", nuContrato "3" and cdConta "4".
            ' Fewer than four parts throws at the first missing index, and the sync record is
            ' left on the server.
            cdEmpresa = chaveSeparada(0)
            cdBandeira = chaveSeparada(1)
            nuContrato = chaveSeparada(2)
            cdConta = chaveSeparada(3)

            ' All four parts go to _obter in the order they were split, so the server must
            ' write them in this order.
            BandeiraCartaoContratoEDIBO = BandeiraCartaoContratoEDIBP._obter(cdEmpresa, cdBandeira, nuContrato, cdConta)
            If BandeiraCartaoContratoEDIBO IsNot Nothing Then
                'Apaga o registro local
                BandeiraCartaoContratoEDIBO.DefinirBDados(LocalBDados)
                BandeiraCartaoContratoEDIBO._consultar()
                BandeiraCartaoContratoEDIBO.IcSincronizando = True
                BandeiraCartaoContratoEDIBO._excluir()
            End If

            'Após a sincronização com o banco local, o registro é removido do banco remoto
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch erro As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela BandeiraCartaoContratoEDI", erro.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", erro.Message, erro)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for BandeiraCartao, keyed by the card brand suffix and the brand id.
    ''' </summary>
    Private Function _excluirBandeiraCartaoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim chaveSeparada As String()
        Dim BandeiraCartaoBO As BandeiraCartaoBO
        Dim BandeiraCartaoBP As BandeiraCartaoBP
        Dim idSufixoBandeiraCartao, idBandeiraCartao As String

        Try

            'Criamos as instâncias das classes
            BandeiraCartaoBP = New BandeiraCartaoBP(LocalBDados, usuarioVO)
            'Cria o objeto de negócio
            BandeiraCartaoBO = New BandeiraCartaoBO(LocalBDados)

            'Como no servidor estão todas as tabelas, o campo DsChave para consultar um registro na tabela BandeiraCartao consulta a PK que é SufixoBandeiraCartao, BandeiraCartao
            chaveSeparada = SincronizacaoBO.DsChave.Split(";")
            ' Parts after the second are ignored, so a longer DsChave still resolves to these
            ' two values.
            idSufixoBandeiraCartao = chaveSeparada(0)
            idBandeiraCartao = chaveSeparada(1)

            BandeiraCartaoBO = BandeiraCartaoBP._obter(idSufixoBandeiraCartao, idBandeiraCartao)
            If BandeiraCartaoBO IsNot Nothing Then
                'Apaga o registro local
                BandeiraCartaoBO.DefinirBDados(LocalBDados)
                BandeiraCartaoBO._consultar()
                BandeiraCartaoBO.IcSincronizando = True
                BandeiraCartaoBO._excluir()
            End If

            'Após a sincronização com o banco local, o registro é removido do banco remoto
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch erro As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela BandeiraCartao", erro.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", erro.Message, erro)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for Banco, which has a single-part key.
    ''' </summary>
    Private Function _excluirBancoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim chaveSeparada As String()
        Dim BancoBO As BancoBO
        Dim BancoBP As BancoBP
        Dim idBanco As String

        Try

            'Criamos as instâncias das classes
            BancoBP = New BancoBP(LocalBDados, usuarioVO)
            'Cria o objeto de negócio
            BancoBO = New BancoBO(LocalBDados)

            'Como no servidor estão todas as tabelas, o campo DsChave para consultar um registro na tabela Banco consulta a PK que é Banco
            chaveSeparada = SincronizacaoBO.DsChave.Split(";")
            ' Only the first part is read, and anything after a semicolon is dropped.
            idBanco = chaveSeparada(0)

            BancoBO = BancoBP._obter(idBanco)
            If BancoBO IsNot Nothing Then
                'Apaga o registro local
                BancoBO.DefinirBDados(LocalBDados)
                BancoBO._consultar()
                BancoBO.IcSincronizando = True
                BancoBO._excluir()
            End If

            'Após a sincronização com o banco local, o registro é removido do banco remoto
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch erro As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Banco", erro.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", erro.Message, erro)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for BaixaRecebivelCartao, keyed by its suffix and id.
    ''' </summary>
    Private Function _excluirBaixaRecebivelCartaoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim chaveSeparada As String()
        Dim BaixaRecebivelCartaoBO As BaixaRecebivelCartaoBO
        Dim BaixaRecebivelCartaoBP As BaixaRecebivelCartaoBP
        Dim idSufixoBaixaRecebivelCartao, idBaixaRecebivelCartao As String

        Try

            'Criamos as instâncias das classes
            BaixaRecebivelCartaoBP = New BaixaRecebivelCartaoBP(LocalBDados, usuarioVO)
            'Cria o objeto de negócio
            BaixaRecebivelCartaoBO = New BaixaRecebivelCartaoBO(LocalBDados)

            'Como no servidor estão todas as tabelas, o campo DsChave para consultar um registro na tabela BaixaRecebivelCartao consulta a PK que é SufixoBaixaRecebivelCartao, BaixaRecebivelCartao
            chaveSeparada = SincronizacaoBO.DsChave.Split(";")
            ' "4;20" gives idSufixoBaixaRecebivelCartao "4" and idBaixaRecebivelCartao "20".
            idSufixoBaixaRecebivelCartao = chaveSeparada(0)
            idBaixaRecebivelCartao = chaveSeparada(1)

            BaixaRecebivelCartaoBO = BaixaRecebivelCartaoBP._obter(idSufixoBaixaRecebivelCartao, idBaixaRecebivelCartao)
            If BaixaRecebivelCartaoBO IsNot Nothing Then
                'Apaga o registro local
                BaixaRecebivelCartaoBO.DefinirBDados(LocalBDados)
                BaixaRecebivelCartaoBO._consultar()
                BaixaRecebivelCartaoBO.IcSincronizando = True
                BaixaRecebivelCartaoBO._excluir()
            End If

            'Após a sincronização com o banco local, o registro é removido do banco remoto
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch erro As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela BaixaRecebivelCartao", erro.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", erro.Message, erro)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for Bairro, which has a single-part key.
    ''' </summary>
    Private Function _excluirBairroLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim chaveSeparada As String()
        Dim BairroBO As BairroBO
        Dim BairroBP As BairroBP
        Dim idBairro As String

        Try

            'Criamos as instâncias das classes
            BairroBP = New BairroBP(LocalBDados, usuarioVO)
            'Cria o objeto de negócio
            BairroBO = New BairroBO(LocalBDados)

            'Como no servidor estão todas as tabelas, o campo DsChave para consultar um registro na tabela Bairro consulta a PK que é Bairro
            chaveSeparada = SincronizacaoBO.DsChave.Split(";")
            ' An empty DsChave gives one empty part, so _obter is called with an empty string
            ' here.
            idBairro = chaveSeparada(0)

            BairroBO = BairroBP._obter(idBairro)
            If BairroBO IsNot Nothing Then
                'Apaga o registro local
                BairroBO.DefinirBDados(LocalBDados)
                BairroBO._consultar()
                BairroBO.IcSincronizando = True
                BairroBO._excluir()
            End If

            'Após a sincronização com o banco local, o registro é removido do banco remoto
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch erro As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Bairro", erro.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", erro.Message, erro)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for AtividadeEconomica, which has a single-part key.
    ''' </summary>
    Private Function _excluirAtividadeEconomicaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim chaveSeparada As String()
        Dim AtividadeEconomicaBO As AtividadeEconomicaBO
        Dim AtividadeEconomicaBP As AtividadeEconomicaBP
        Dim idAtividadeEconomica As String

        Try

            'Criamos as instâncias das classes
            AtividadeEconomicaBP = New AtividadeEconomicaBP(LocalBDados, usuarioVO)
            'Cria o objeto de negócio
            AtividadeEconomicaBO = New AtividadeEconomicaBO(LocalBDados)

            'Como no servidor estão todas as tabelas, o campo DsChave para consultar um registro na tabela AtividadeEconomica consulta a PK que é AtividadeEconomica
            chaveSeparada = SincronizacaoBO.DsChave.Split(";")
            ' Only the first part is read, so a stray trailing semicolon does not change the
            ' key.
            idAtividadeEconomica = chaveSeparada(0)

            AtividadeEconomicaBO = AtividadeEconomicaBP._obter(idAtividadeEconomica)
            If AtividadeEconomicaBO IsNot Nothing Then
                'Apaga o registro local
                AtividadeEconomicaBO.DefinirBDados(LocalBDados)
                AtividadeEconomicaBO._consultar()
                AtividadeEconomicaBO.IcSincronizando = True
                AtividadeEconomicaBO._excluir()
            End If

            'Após a sincronização com o banco local, o registro é removido do banco remoto
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch erro As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela AtividadeEconomica", erro.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", erro.Message, erro)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for ArquivoCNAB240. The first key part is the bank suffix.
    ''' </summary>
    Private Function _excluirArquivoCNAB240Local(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim chaveSeparada As String()
        Dim ArquivoCNAB240BO As ArquivoCNAB240BO
        Dim ArquivoCNAB240BP As ArquivoCNAB240BP
        Dim idSufixoBanco, idArquivoCNAB240 As String

        Try

            'Criamos as instâncias das classes
            ArquivoCNAB240BP = New ArquivoCNAB240BP(LocalBDados, usuarioVO)
            'Cria o objeto de negócio
            ArquivoCNAB240BO = New ArquivoCNAB240BO(LocalBDados)

            'Como no servidor estão todas as tabelas, o campo DsChave para consultar um registro na tabela ArquivoCNAB240 consulta a PK que é SufixoBanco, ArquivoCNAB240
            chaveSeparada = SincronizacaoBO.DsChave.Split(";")
            ' Suffix first, file id second, matching the argument order of _obter.
            idSufixoBanco = chaveSeparada(0)
            idArquivoCNAB240 = chaveSeparada(1)

            ArquivoCNAB240BO = ArquivoCNAB240BP._obter(idSufixoBanco, idArquivoCNAB240)
            If ArquivoCNAB240BO IsNot Nothing Then
                'Apaga o registro local
                ArquivoCNAB240BO.DefinirBDados(LocalBDados)
                ArquivoCNAB240BO._consultar()
                ArquivoCNAB240BO.IcSincronizando = True
                ArquivoCNAB240BO._excluir()
            End If

            'Após a sincronização com o banco local, o registro é removido do banco remoto
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch erro As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ArquivoCNAB240", erro.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", erro.Message, erro)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for ApuracaoPIS, which needs a three-part key.
    ''' </summary>
    Private Function _excluirApuracaoPISLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim chaveSeparada As String()
        Dim ApuracaoPISBO As ApuracaoPISBO
        Dim ApuracaoPISBP As ApuracaoPISBP
        Dim idSufixoTabelaBase, idTabelaBase, dtTabelaBase As String

        Try

            'Criamos as instâncias das classes
            ApuracaoPISBP = New ApuracaoPISBP(LocalBDados, usuarioVO)
            'Cria o objeto de negócio
            ApuracaoPISBO = New ApuracaoPISBO(LocalBDados)

            'Como no servidor estão todas as tabelas, o campo DsChave para consultar um registro na tabela ApuracaoPIS consulta a PK que é SufixoTabelaBase, TabelaBase, DtTabelaBase
            chaveSeparada = SincronizacaoBO.DsChave.Split(";")
            ' "5;9;X" gives idSufixoTabelaBase "5", idTabelaBase "9" and dtTabelaBase "X".
            ' Fewer than three parts throws and leaves the sync record on the server.
            idSufixoTabelaBase = chaveSeparada(0)
            idTabelaBase = chaveSeparada(1)
            ' dtTabelaBase is passed on as the raw text from DsChave with no conversion here.
            ' Its format has to be one that _obter accepts.
            dtTabelaBase = chaveSeparada(2)

            ' All three parts are passed as strings. Any type conversion happens inside
            ' _obter, and a failure there also ends in the Catch.
            ApuracaoPISBO = ApuracaoPISBP._obter(idSufixoTabelaBase, idTabelaBase, dtTabelaBase)
            If ApuracaoPISBO IsNot Nothing Then
                'Apaga o registro local
                ApuracaoPISBO.DefinirBDados(LocalBDados)
                ApuracaoPISBO._consultar()
                ApuracaoPISBO.IcSincronizando = True
                ApuracaoPISBO._excluir()
            End If

            'Após a sincronização com o banco local, o registro é removido do banco remoto
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch erro As Exception
            ' The table label is fixed text per method, so a copied method needs its own label
            ' to keep errors traceable to the right table.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ApuracaoPIS", erro.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", erro.Message, erro)
            Return False
        End Try
    End Function

End Class
