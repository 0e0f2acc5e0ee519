Imports System.Transactions
Imports BriviLio.Valor.Comum


Partial Public Class AtualizacaoBP

#Region "Rotinas Privadas"

#Region "Atualizacao.bpc"

    ''' <summary>
    ''' Sends one pending Pessoa change to the server and removes its local sync entry. It returns
    ''' True when the entry was handled and False when any other error was reported and logged. It
    ''' rethrows when the message shows the connection was lost, so the caller stops the run. Every
    ''' _enviar function below keeps this same contract; only the table and the key layout differ.
    ''' </summary>
    Private Function _enviarPessoa(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim PessoaBP As PessoaBP
        Dim PessoaBPServidor As PessoaBP
        Dim PessoaBO As PessoaBO
        Dim vChave() As String
        Dim vPessoaBO As PessoaBO = Nothing
        Try
            ' Instancia os objetos de acesso à base
            PessoaBP = New PessoaBP(LocalBDados, usuarioVO)
            ' Two instances of the same type are needed: the local one reads the record, and only
            ' the server one supplies the BDados the save is pointed at.
            PessoaBPServidor = New PessoaBP(ServidorBDados, usuarioVO)
            PessoaBO = New PessoaBO(PessoaBPServidor.BDados)
            ' Pega a chave primária
            vChave = SincronizacaoBO.DsChave.Split(";"c)
            ' DsChave holds the key fields separated by ";" in the order the _obter overload
            ' expects. Only the first part is read here, so "15" and "15;9" both give IdPessoa
            ' "15".
            Dim IdPessoa As String = vChave(0)
            ' Carrega o VO com o registro que foi sincronizado
            vPessoaBO = PessoaBP._obter(IdPessoa)
            ' Substitui os dados no servidor
            If Not vPessoaBO Is Nothing Then
                ' The flag is set on the loaded object before it is moved to the server
                ' connection, so the save below runs with it already on.
                vPessoaBO.IcSincronizando = True
                ' The object was read through the local connection, and rebinding it here is what
                ' makes _salvar write to the server instead of back to the local base. This call
                ' has to stay between _obter and _salvar.
                vPessoaBO.DefinirBDados(PessoaBPServidor.BDados)
                ' If this save throws, control goes to the catch before the sync entry is deleted,
                ' so the entry stays pending and the record is sent again on a later run.
                vPessoaBO._salvar()
            End If
            ' Exclui o registro da tabela Sincronizacao
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            ' This is also reached when _obter found nothing locally: the entry is still deleted
            ' and nothing is written to the server for it.
            Return True

        Catch ex As Exception
            ' Atualiza o formulário externo
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Pessoa", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' Registra o erro no LOG de sincronização
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Verifica se o erro foi devido a perda da conexão
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                ' Only these two message texts count as a lost connection. Matching is by text, so
                ' a provider message worded any other way falls to the False branch and the run
                ' goes on.
                Throw ex
            Else
                ' Any other failure ends here, including a DsChave with fewer parts than the key
                ' needs, which throws IndexOutOfRangeException. The entry is kept and the caller
                ' can move on to the next record.
                Return False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Same contract as _enviarPessoa, for PessoaIntegracao; the key is a single part.
    ''' </summary>
    Private Function _enviarPessoaIntegracao(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim PessoaIntegracaoBP As PessoaIntegracaoBP
        Dim PessoaIntegracaoBPServidor As PessoaIntegracaoBP
        Dim PessoaIntegracaoBO As PessoaIntegracaoBO
        Dim vChave() As String
        Dim vPessoaIntegracaoBO As PessoaIntegracaoBO = Nothing
        Try
            ' Instancia os objetos de acesso à base
            PessoaIntegracaoBP = New PessoaIntegracaoBP(LocalBDados, usuarioVO)
            PessoaIntegracaoBPServidor = New PessoaIntegracaoBP(ServidorBDados, usuarioVO)
            PessoaIntegracaoBO = New PessoaIntegracaoBO(PessoaIntegracaoBPServidor.BDados)
            ' Pega a chave primária
            vChave = SincronizacaoBO.DsChave.Split(";"c)
            ' For example, DsChave "8" gives IdPessoaIntegracao "8"; any extra parts are ignored.
            Dim IdPessoaIntegracao As String = vChave(0)
            ' Carrega o VO com o registro que foi sincronizado
            vPessoaIntegracaoBO = PessoaIntegracaoBP._obter(IdPessoaIntegracao)
            ' Substitui os dados no servidor
            If Not vPessoaIntegracaoBO Is Nothing Then
                vPessoaIntegracaoBO.IcSincronizando = True
                vPessoaIntegracaoBO.DefinirBDados(PessoaIntegracaoBPServidor.BDados)
                vPessoaIntegracaoBO._salvar()
            End If
            ' Exclui o registro da tabela Sincronizacao
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Atualiza o formulário externo
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela PessoaIntegracao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' Registra o erro no LOG de sincronização
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Verifica se o erro foi devido a perda da conexão
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Same contract as _enviarPessoa, for PontoFuncionario, with a three-part key.
    ''' </summary>
    Private Function _enviarPontoFuncionario(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim PontoFuncionarioBP As PontoFuncionarioBP
        Dim PontoFuncionarioBPServidor As PontoFuncionarioBP
        Dim PontoFuncionarioBO As PontoFuncionarioBO
        Dim vChave() As String
        Dim vPontoFuncionarioBO As PontoFuncionarioBO = Nothing
        Try
            ' Instancia os objetos de acesso à base
            PontoFuncionarioBP = New PontoFuncionarioBP(LocalBDados, usuarioVO)
            PontoFuncionarioBPServidor = New PontoFuncionarioBP(ServidorBDados, usuarioVO)
            PontoFuncionarioBO = New PontoFuncionarioBO(PontoFuncionarioBPServidor.BDados)
            ' Pega a chave primária
            vChave = SincronizacaoBO.DsChave.Split(";"c)
            ' For example, DsChave "3;17;X" gives IdPonto "3", IdFuncionario "17" and DhSaida "X".
            ' Fewer than three parts throws before anything is saved, and the function returns
            ' False.
            Dim IdPonto As String = vChave(0)
            Dim IdFuncionario As String = vChave(1)
            ' DhSaida is passed to _obter as the raw text from DsChave, with no date parsing here,
            ' so the lookup depends on that text being in the form _obter accepts.
            Dim DhSaida As String = vChave(2)
            ' Carrega o VO com o registro que foi sincronizado
            vPontoFuncionarioBO = PontoFuncionarioBP._obter(IdPonto, IdFuncionario, DhSaida)
            ' Substitui os dados no servidor
            If Not vPontoFuncionarioBO Is Nothing Then
                vPontoFuncionarioBO.IcSincronizando = True
                vPontoFuncionarioBO.DefinirBDados(PontoFuncionarioBPServidor.BDados)
                ' The order is the same as in every function here: load locally, rebind to the
                ' server, save, and only then delete the local entry.
                vPontoFuncionarioBO._salvar()
            End If
            ' Exclui o registro da tabela Sincronizacao
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Atualiza o formulário externo
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela PontoFuncionario", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' Registra o erro no LOG de sincronização
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Verifica se o erro foi devido a perda da conexão
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Same contract as _enviarPessoa, for PonVen, with a two-part key.
    ''' </summary>
    Private Function _enviarPonVen(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim PonVenBP As PonVenBP
        Dim PonVenBPServidor As PonVenBP
        Dim PonVenBO As PonVenBO
        Dim vChave() As String
        Dim vPonVenBO As PonVenBO = Nothing
        Try
            ' Instancia os objetos de acesso à base
            PonVenBP = New PonVenBP(LocalBDados, usuarioVO)
            PonVenBPServidor = New PonVenBP(ServidorBDados, usuarioVO)
            PonVenBO = New PonVenBO(PonVenBPServidor.BDados)
            ' Pega a chave primária
            vChave = SincronizacaoBO.DsChave.Split(";"c)
            ' For example, DsChave "7;42" gives IdPonven "7" and NrItem "42".
            Dim IdPonven As String = vChave(0)
            Dim NrItem As String = vChave(1)
            ' Carrega o VO com o registro que foi sincronizado
            vPonVenBO = PonVenBP._obter(IdPonven, NrItem)
            ' Substitui os dados no servidor
            If Not vPonVenBO Is Nothing Then
                vPonVenBO.IcSincronizando = True
                vPonVenBO.DefinirBDados(PonVenBPServidor.BDados)
                vPonVenBO._salvar()
            End If
            ' Exclui o registro da tabela Sincronizacao
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Atualiza o formulário externo
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela PonVen", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' Registra o erro no LOG de sincronização
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Verifica se o erro foi devido a perda da conexão
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Same contract as _enviarPessoa, for PrecoProduto. The key is IdElementoPreco then IdProduto,
    ''' and the parts are positional, so the producer of DsChave must write them in that order.
    ''' </summary>
    Private Function _enviarPrecoProduto(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim PrecoProdutoBP As PrecoProdutoBP
        Dim PrecoProdutoBPServidor As PrecoProdutoBP
        Dim PrecoProdutoBO As PrecoProdutoBO
        Dim vChave() As String
        Dim vPrecoProdutoBO As PrecoProdutoBO = Nothing
        Try
            ' Instancia os objetos de acesso à base
            PrecoProdutoBP = New PrecoProdutoBP(LocalBDados, usuarioVO)
            PrecoProdutoBPServidor = New PrecoProdutoBP(ServidorBDados, usuarioVO)
            PrecoProdutoBO = New PrecoProdutoBO(PrecoProdutoBPServidor.BDados)
            ' Pega a chave primária
            vChave = SincronizacaoBO.DsChave.Split(";"c)
            ' For example, DsChave "4;310" gives IdElementoPreco "4" and IdProduto "310".
            Dim IdElementoPreco As String = vChave(0)
            Dim IdProduto As String = vChave(1)
            ' Carrega o VO com o registro que foi sincronizado
            vPrecoProdutoBO = PrecoProdutoBP._obter(IdElementoPreco, IdProduto)
            ' Substitui os dados no servidor
            If Not vPrecoProdutoBO Is Nothing Then
                vPrecoProdutoBO.IcSincronizando = True
                vPrecoProdutoBO.DefinirBDados(PrecoProdutoBPServidor.BDados)
                vPrecoProdutoBO._salvar()
            End If
            ' Exclui o registro da tabela Sincronizacao
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Atualiza o formulário externo
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela PrecoProduto", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' Registra o erro no LOG de sincronização
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Verifica se o erro foi devido a perda da conexão
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Same contract as _enviarPessoa, for ProcessoContaGerencial; the key is a single part.
    ''' </summary>
    Private Function _enviarProcessoContaGerencial(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim ProcessoContaGerencialBP As ProcessoContaGerencialBP
        Dim ProcessoContaGerencialBPServidor As ProcessoContaGerencialBP
        Dim ProcessoContaGerencialBO As ProcessoContaGerencialBO
        Dim vChave() As String
        Dim vProcessoContaGerencialBO As ProcessoContaGerencialBO = Nothing
        Try
            ' Instancia os objetos de acesso à base
            ProcessoContaGerencialBP = New ProcessoContaGerencialBP(LocalBDados, usuarioVO)
            ProcessoContaGerencialBPServidor = New ProcessoContaGerencialBP(ServidorBDados, usuarioVO)
            ProcessoContaGerencialBO = New ProcessoContaGerencialBO(ProcessoContaGerencialBPServidor.BDados)
            ' Pega a chave primária
            vChave = SincronizacaoBO.DsChave.Split(";"c)
            ' Only the first part of DsChave is read, so extra parts are ignored.
            Dim IdProcesso As String = vChave(0)
            ' Carrega o VO com o registro que foi sincronizado
            vProcessoContaGerencialBO = ProcessoContaGerencialBP._obter(IdProcesso)
            ' Substitui os dados no servidor
            If Not vProcessoContaGerencialBO Is Nothing Then
                vProcessoContaGerencialBO.IcSincronizando = True
                vProcessoContaGerencialBO.DefinirBDados(ProcessoContaGerencialBPServidor.BDados)
                vProcessoContaGerencialBO._salvar()
            End If
            ' Exclui o registro da tabela Sincronizacao
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Atualiza o formulário externo
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ProcessoContaGerencial", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' Registra o erro no LOG de sincronização
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Verifica se o erro foi devido a perda da conexão
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Same contract as _enviarPessoa, for ProducaoProduto, with the key IdProduto then IdSetor.
    ''' </summary>
    Private Function _enviarProducaoProduto(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim ProducaoProdutoBP As ProducaoProdutoBP
        Dim ProducaoProdutoBPServidor As ProducaoProdutoBP
        Dim ProducaoProdutoBO As ProducaoProdutoBO
        Dim vChave() As String
        Dim vProducaoProdutoBO As ProducaoProdutoBO = Nothing
        Try
            ' Instancia os objetos de acesso à base
            ProducaoProdutoBP = New ProducaoProdutoBP(LocalBDados, usuarioVO)
            ProducaoProdutoBPServidor = New ProducaoProdutoBP(ServidorBDados, usuarioVO)
            ProducaoProdutoBO = New ProducaoProdutoBO(ProducaoProdutoBPServidor.BDados)
            ' Pega a chave primária
            vChave = SincronizacaoBO.DsChave.Split(";"c)
            ' For example, DsChave "310;2" gives IdProduto "310" and IdSetor "2".
            Dim IdProduto As String = vChave(0)
            Dim IdSetor As String = vChave(1)
            ' Carrega o VO com o registro que foi sincronizado
            vProducaoProdutoBO = ProducaoProdutoBP._obter(IdProduto, IdSetor)
            ' Substitui os dados no servidor
            If Not vProducaoProdutoBO Is Nothing Then
                vProducaoProdutoBO.IcSincronizando = True
                vProducaoProdutoBO.DefinirBDados(ProducaoProdutoBPServidor.BDados)
                vProducaoProdutoBO._salvar()
            End If
            ' Exclui o registro da tabela Sincronizacao
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Atualiza o formulário externo
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ProducaoProduto", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' Registra o erro no LOG de sincronização
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Verifica se o erro foi devido a perda da conexão
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Same contract as _enviarPessoa, for Produto, with the key IdProduto then IdPessoa.
    ''' </summary>
    Private Function _enviarProduto(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim ProdutoBP As ProdutoBP
        Dim ProdutoBPServidor As ProdutoBP
        Dim ProdutoBO As ProdutoBO
        Dim vChave() As String
        Dim vProdutoBO As ProdutoBO = Nothing
        Try
            ' Instancia os objetos de acesso à base
            ProdutoBP = New ProdutoBP(LocalBDados, usuarioVO)
            ProdutoBPServidor = New ProdutoBP(ServidorBDados, usuarioVO)
            ProdutoBO = New ProdutoBO(ProdutoBPServidor.BDados)
            ' Pega a chave primária
            vChave = SincronizacaoBO.DsChave.Split(";"c)
            ' For example, DsChave "310;15" gives IdProduto "310" and IdPessoa "15". A single-part
            ' key throws and returns False.
            Dim IdProduto As String = vChave(0)
            Dim IdPessoa As String = vChave(1)
            ' Carrega o VO com o registro que foi sincronizado
            vProdutoBO = ProdutoBP._obter(IdProduto, IdPessoa)
            ' Substitui os dados no servidor
            If Not vProdutoBO Is Nothing Then
                vProdutoBO.IcSincronizando = True
                vProdutoBO.DefinirBDados(ProdutoBPServidor.BDados)
                vProdutoBO._salvar()
            End If
            ' Exclui o registro da tabela Sincronizacao
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Atualiza o formulário externo
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Produto", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' Registra o erro no LOG de sincronização
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Verifica se o erro foi devido a perda da conexão
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Same contract as _enviarPessoa, for ProdutoANP; the key is a single part.
    ''' </summary>
    Private Function _enviarProdutoANP(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim ProdutoANPBP As ProdutoANPBP
        Dim ProdutoANPBPServidor As ProdutoANPBP
        Dim ProdutoANPBO As ProdutoANPBO
        Dim vChave() As String
        Dim vProdutoANPBO As ProdutoANPBO = Nothing
        Try
            ' Instancia os objetos de acesso à base
            ProdutoANPBP = New ProdutoANPBP(LocalBDados, usuarioVO)
            ProdutoANPBPServidor = New ProdutoANPBP(ServidorBDados, usuarioVO)
            ProdutoANPBO = New ProdutoANPBO(ProdutoANPBPServidor.BDados)
            ' Pega a chave primária
            vChave = SincronizacaoBO.DsChave.Split(";"c)
            ' Only the first part of DsChave is read, so extra parts are ignored.
            Dim IdProdutoANP As String = vChave(0)
            ' Carrega o VO com o registro que foi sincronizado
            vProdutoANPBO = ProdutoANPBP._obter(IdProdutoANP)
            ' Substitui os dados no servidor
            If Not vProdutoANPBO Is Nothing Then
                vProdutoANPBO.IcSincronizando = True
                vProdutoANPBO.DefinirBDados(ProdutoANPBPServidor.BDados)
                vProdutoANPBO._salvar()
            End If
            ' Exclui o registro da tabela Sincronizacao
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Atualiza o formulário externo
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ProdutoANP", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' Registra o erro no LOG de sincronização
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Verifica se o erro foi devido a perda da conexão
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Same contract as _enviarPessoa, for ProdutoEmInventarioDeEstoque, with a three-part key:
    ''' inventory, product, then stock location.
    ''' </summary>
    Private Function _enviarProdutoEmInventarioDeEstoque(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim ProdutoEmInventarioDeEstoqueBP As ProdutoEmInventarioDeEstoqueBP
        Dim ProdutoEmInventarioDeEstoqueBPServidor As ProdutoEmInventarioDeEstoqueBP
        Dim ProdutoEmInventarioDeEstoqueBO As ProdutoEmInventarioDeEstoqueBO
        Dim vChave() As String
        Dim vProdutoEmInventarioDeEstoqueBO As ProdutoEmInventarioDeEstoqueBO = Nothing
        Try
            ' Instancia os objetos de acesso à base
            ProdutoEmInventarioDeEstoqueBP = New ProdutoEmInventarioDeEstoqueBP(LocalBDados, usuarioVO)
            ProdutoEmInventarioDeEstoqueBPServidor = New ProdutoEmInventarioDeEstoqueBP(ServidorBDados, usuarioVO)
            ProdutoEmInventarioDeEstoqueBO = New ProdutoEmInventarioDeEstoqueBO(ProdutoEmInventarioDeEstoqueBPServidor.BDados)
            ' Pega a chave primária
            vChave = SincronizacaoBO.DsChave.Split(";"c)
            ' For example, DsChave "5;90;12" gives IdInventarioDeEstoque "5", IdProduto "90" and
            ' IdPessoaLocalDeEstoque "12".
            Dim IdInventarioDeEstoque As String = vChave(0)
            Dim IdProduto As String = vChave(1)
            Dim IdPessoaLocalDeEstoque As String = vChave(2)
            ' Carrega o VO com o registro que foi sincronizado
            vProdutoEmInventarioDeEstoqueBO = ProdutoEmInventarioDeEstoqueBP._obter(IdInventarioDeEstoque, IdProduto, IdPessoaLocalDeEstoque)
            ' Substitui os dados no servidor
            If Not vProdutoEmInventarioDeEstoqueBO Is Nothing Then
                vProdutoEmInventarioDeEstoqueBO.IcSincronizando = True
                vProdutoEmInventarioDeEstoqueBO.DefinirBDados(ProdutoEmInventarioDeEstoqueBPServidor.BDados)
                vProdutoEmInventarioDeEstoqueBO._salvar()
            End If
            ' Exclui o registro da tabela Sincronizacao
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Atualiza o formulário externo
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ProdutoEmInventarioDeEstoque", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' Registra o erro no LOG de sincronização
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Verifica se o erro foi devido a perda da conexão
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Same contract as _enviarPessoa, for ProdutoFornecedor, with a three-part key: product,
    ''' supplier, then IdRevendaFornecedor.
    ''' </summary>
    Private Function _enviarProdutoFornecedor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim ProdutoFornecedorBP As ProdutoFornecedorBP
        Dim ProdutoFornecedorBPServidor As ProdutoFornecedorBP
        Dim ProdutoFornecedorBO As ProdutoFornecedorBO
        Dim vChave() As String
        Dim vProdutoFornecedorBO As ProdutoFornecedorBO = Nothing
        Try
            ' Instancia os objetos de acesso à base
            ProdutoFornecedorBP = New ProdutoFornecedorBP(LocalBDados, usuarioVO)
            ProdutoFornecedorBPServidor = New ProdutoFornecedorBP(ServidorBDados, usuarioVO)
            ProdutoFornecedorBO = New ProdutoFornecedorBO(ProdutoFornecedorBPServidor.BDados)
            ' Pega a chave primária
            vChave = SincronizacaoBO.DsChave.Split(";"c)
            ' For example, DsChave "90;33;1" gives IdProduto "90", IdFornecedor "33" and
            ' IdRevendaFornecedor "1".
            Dim IdProduto As String = vChave(0)
            Dim IdFornecedor As String = vChave(1)
            Dim IdRevendaFornecedor As String = vChave(2)
            ' Carrega o VO com o registro que foi sincronizado
            vProdutoFornecedorBO = ProdutoFornecedorBP._obter(IdProduto, IdFornecedor, IdRevendaFornecedor)
            ' Substitui os dados no servidor
            If Not vProdutoFornecedorBO Is Nothing Then
                vProdutoFornecedorBO.IcSincronizando = True
                vProdutoFornecedorBO.DefinirBDados(ProdutoFornecedorBPServidor.BDados)
                vProdutoFornecedorBO._salvar()
            End If
            ' Exclui o registro da tabela Sincronizacao
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Atualiza o formulário externo
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ProdutoFornecedor", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' Registra o erro no LOG de sincronização
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Verifica se o erro foi devido a perda da conexão
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Same contract as _enviarPessoa, for ProdutoImportacaoVendaECF, with a three-part key:
    ''' product, IdARQUIVOPRODUTO, then NrLinha.
    ''' </summary>
    Private Function _enviarProdutoImportacaoVendaECF(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim ProdutoImportacaoVendaECFBP As ProdutoImportacaoVendaECFBP
        Dim ProdutoImportacaoVendaECFBPServidor As ProdutoImportacaoVendaECFBP
        Dim ProdutoImportacaoVendaECFBO As ProdutoImportacaoVendaECFBO
        Dim vChave() As String
        Dim vProdutoImportacaoVendaECFBO As ProdutoImportacaoVendaECFBO = Nothing
        Try
            ' Instancia os objetos de acesso à base
            ProdutoImportacaoVendaECFBP = New ProdutoImportacaoVendaECFBP(LocalBDados, usuarioVO)
            ProdutoImportacaoVendaECFBPServidor = New ProdutoImportacaoVendaECFBP(ServidorBDados, usuarioVO)
            ProdutoImportacaoVendaECFBO = New ProdutoImportacaoVendaECFBO(ProdutoImportacaoVendaECFBPServidor.BDados)
            ' Pega a chave primária
            vChave = SincronizacaoBO.DsChave.Split(";"c)
            ' For example, DsChave "90;6;140" gives IdProduto "90", IdARQUIVOPRODUTO "6" and
            ' NrLinha "140". All parts stay text and are passed to _obter unconverted.
            Dim IdProduto As String = vChave(0)
            Dim IdARQUIVOPRODUTO As String = vChave(1)
            Dim NrLinha As String = vChave(2)
            ' Carrega o VO com o registro que foi sincronizado
            vProdutoImportacaoVendaECFBO = ProdutoImportacaoVendaECFBP._obter(IdProduto, IdARQUIVOPRODUTO, NrLinha)
            ' Substitui os dados no servidor
            If Not vProdutoImportacaoVendaECFBO Is Nothing Then
                vProdutoImportacaoVendaECFBO.IcSincronizando = True
                vProdutoImportacaoVendaECFBO.DefinirBDados(ProdutoImportacaoVendaECFBPServidor.BDados)
                ' As in the other functions, a failure here leaves the sync entry in place, so a
                ' line already sent but not yet removed locally is sent again on the next run.
                vProdutoImportacaoVendaECFBO._salvar()
            End If
            ' Exclui o registro da tabela Sincronizacao
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Atualiza o formulário externo
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ProdutoImportacaoVendaECF", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' Registra o erro no LOG de sincronização
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Verifica se o erro foi devido a perda da conexão
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If

        End Try

    End Function

#End Region

#End Region


End Class
