Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Exception
Imports BriviLio.Valor.Controlador
Imports FirebirdSql.Data.FirebirdClient
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports Boleto.Net
Imports Boleto.Net.Extensions
Imports Boleto.Net.Imagens

Partial Public Class AtualizacaoBP

#Region " Eventos "

#End Region

    ''' <summary>
    ''' [XE "Cidade:Receber"] Sincroniza Cidade no PDV
    ''' </summary>
    ''' <param name="SincronizacaoBO">Classe BO de Cidade</param>
    Private Function _receberCidade(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        ' Copies one city from the server to the local database, using the key held in the sync
        ' entry. Returns True once the entry is deleted and False on a handled failure. Only the
        ' two connection-drop errors escape to the caller.
        Dim CidadeBP As CidadeBP
        Dim CidadeBPLocal As CidadeBP
        Dim vLista() As String
        Dim vIdCidade As String
        Dim Cidade As CidadeBO = Nothing

        'NÍVEL 1 DE TRATAMENTO DE ERROS - Início 
        Try

            'Busca Banco de dados 
            CidadeBP = New CidadeBP(ServidorBDados, usuarioVO)
            CidadeBPLocal = New CidadeBP(LocalBDados, usuarioVO)

            'Objetos
            'Inicia objeto com o banco      
            Cidade = New CidadeBO(LocalBDados)
            ' DsChave holds the key fields separated by ";" in a fixed order. Here the first field
            ' is the city id, so "35" gives vIdCidade "35". An empty DsChave still splits into one
            ' empty field.
            vLista = SincronizacaoBO.DsChave.Split(";")

            vIdCidade = vLista(0)

            ' The entry carries only the key, so the data saved is whatever the server holds at
            ' this moment. If the server returns Nothing, nothing is written locally.
            Cidade = CidadeBP._obter(vIdCidade)
            'Completa Objetos com o banco

            If Not Cidade Is Nothing Then
                ' The flag is set before the object is rebound and saved, so the local save runs
                ' with it on.
                Cidade.IcSincronizando = True
                ' The object was loaded through the server BP. It is pointed at LocalBDados here
                ' so that _salvar targets the point-of-sale database.
                Cidade.DefinirBDados(LocalBDados)
                Cidade._salvar()
            End If
            ' Runs whether or not the server returned a record, so an entry whose record no longer
            ' exists is still cleared and the local copy is left untouched. It comes after the
            ' save, so a save that throws skips this call and the entry stays for the next run.
            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            'NÍVEL 1 DE TRATAMENTO DE ERROS - Prevê falha no envio dos dados  
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Cidade", Ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.EXC_EXCEPTION, QtTotalDeRegistro)

            ' The listener is told first and the text log written second, both before any rethrow,
            ' so a dropped connection is reported and logged like any other error.
            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)

            'Tratamento para erros de queda de conexao inerente ao voip
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw Ex
            End If
            ' Both checks match on message text, so they depend on the exact Portuguese wording of
            ' the message. A message worded any other way falls through to Return False.
            If Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw Ex
            End If
            ' Any other error stops only this record. The sync entry is kept and the caller gets
            ' False and can go on to the next one.
            Return False

        End Try
        'NÍVEL 1 DE TRATAMENTO DE ERROS - Fim 
    End Function

    ''' <summary>
    ''' [XE "Cliente:Receber"] Sincroniza Cliente no PDV
    ''' </summary>
    ''' <param name="SincronizacaoBO">Classe BO de Cliente</param>
    Private Function _receberCliente(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        ' Copies one customer from the server to the local database. It follows the same flow and
        ' error rules as _receberCidade.
        Dim ClienteBP As ClienteBP
        Dim ClienteBPLocal As ClienteBP
        Dim vLista() As String
        Dim vIdEmpresa As String
        Dim vIdCliente As String
        Dim Cliente As ClienteBO = Nothing

        'NÍVEL 1 DE TRATAMENTO DE ERROS - Início 
        Try

            'Busca Banco de dados 
            ClienteBP = New ClienteBP(ServidorBDados, usuarioVO)
            ClienteBPLocal = New ClienteBP(LocalBDados, usuarioVO)

            'Objetos
            'Inicia objeto com o banco      
            Cliente = New ClienteBO(LocalBDados)
            vLista = SincronizacaoBO.DsChave.Split(";")

            ' The key order is company, then customer. For example, "1;250" gives vIdEmpresa "1"
            ' and vIdCliente "250". With fewer than two fields, vLista(1) throws
            ' IndexOutOfRangeException, which lands in the catch, returns False and leaves the
            ' entry in place.
            vIdEmpresa = vLista(0)
            vIdCliente = vLista(1)

            Cliente = ClienteBP._obter(vIdEmpresa, vIdCliente)
            'Completa Objetos com o banco

            If Not Cliente Is Nothing Then
                Cliente.IcSincronizando = True
                Cliente.DefinirBDados(LocalBDados)
                Cliente._salvar()
            End If
            ' Cleared even when the server had no such customer.
            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            'NÍVEL 1 DE TRATAMENTO DE ERROS - Prevê falha no envio dos dados  
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Cliente", Ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.EXC_EXCEPTION, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)

            'Tratamento para erros de queda de conexao inerente ao voip
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw Ex
            End If
            If Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw Ex
            End If
            Return False

        End Try
        'NÍVEL 1 DE TRATAMENTO DE ERROS - Fim 
    End Function


    ''' <summary>
    ''' [XE "ClienteFidelidade:Receber"] Sincroniza ClienteFidelidade no PDV
    ''' </summary>
    ''' <param name="SincronizacaoBO">Classe BO de ClienteFidelidade</param>
    Private Function _receberClienteFidelidade(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        ' Copies one loyalty record, keyed by a single id. It follows the same flow and error
        ' rules as _receberCidade.
        Dim ClienteFidelidadeBP As ClienteFidelidadeBP
        Dim ClienteFidelidadeBPLocal As ClienteFidelidadeBP
        Dim vLista() As String
        Dim vIdClienteFidelidade As String
        Dim ClienteFidelidade As ClienteFidelidadeBO = Nothing

        'NÍVEL 1 DE TRATAMENTO DE ERROS - Início 
        Try

            'Busca Banco de dados 
            ClienteFidelidadeBP = New ClienteFidelidadeBP(ServidorBDados, usuarioVO)
            ClienteFidelidadeBPLocal = New ClienteFidelidadeBP(LocalBDados, usuarioVO)

            'Objetos
            'Inicia objeto com o banco      
            ClienteFidelidade = New ClienteFidelidadeBO(LocalBDados)
            vLista = SincronizacaoBO.DsChave.Split(";")

            ' Only the first field is read, so anything after a ";" is ignored.
            vIdClienteFidelidade = vLista(0)

            ClienteFidelidade = ClienteFidelidadeBP._obter(vIdClienteFidelidade)
            'Completa Objetos com o banco

            If Not ClienteFidelidade Is Nothing Then
                ClienteFidelidade.IcSincronizando = True
                ClienteFidelidade.DefinirBDados(LocalBDados)
                ClienteFidelidade._salvar()
            End If
            ' Cleared even when the server had no such record.
            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            'NÍVEL 1 DE TRATAMENTO DE ERROS - Prevê falha no envio dos dados  
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ClienteFidelidade", Ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.EXC_EXCEPTION, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)

            'Tratamento para erros de queda de conexao inerente ao voip
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw Ex
            End If
            If Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw Ex
            End If
            Return False

        End Try
        'NÍVEL 1 DE TRATAMENTO DE ERROS - Fim 
    End Function


    ''' <summary>
    ''' [XE "CodRegSaida:Receber"] Sincroniza CodRegSaida no PDV
    ''' </summary>
    ''' <param name="SincronizacaoBO">Classe BO de CodRegSaida</param>
    Private Function _receberCodRegSaida(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        ' Copies one output code record, which needs a four-part key. It follows the same flow and
        ' error rules as _receberCidade.
        Dim CodRegSaidaBP As CodRegSaidaBP
        Dim CodRegSaidaBPLocal As CodRegSaidaBP
        Dim vLista() As String
        Dim vIdEmpresa As String
        Dim vCodRegSaida As String
        Dim vCodSeq As String
        Dim vCodFaixa As String
        Dim CodRegSaida As CodRegSaidaBO = Nothing

        'NÍVEL 1 DE TRATAMENTO DE ERROS - Início 
        Try

            'Busca Banco de dados 
            CodRegSaidaBP = New CodRegSaidaBP(ServidorBDados, usuarioVO)
            CodRegSaidaBPLocal = New CodRegSaidaBP(LocalBDados, usuarioVO)

            'Objetos
            'Inicia objeto com o banco      
            CodRegSaida = New CodRegSaidaBO(LocalBDados)
            vLista = SincronizacaoBO.DsChave.Split(";")

            ' The fields are company, CodRegSaida, CodSeq and CodFaixa, in that order and kept as
            ' strings. For example, "1;10;3;2" gives 1, 10, 3 and 2. The order must match the
            ' parameters of _obter. A key with fewer than four fields throws before anything is
            ' saved.
            vIdEmpresa = vLista(0)
            vCodRegSaida = vLista(1)
            vCodSeq = vLista(2)
            vCodFaixa = vLista(3)

            CodRegSaida = CodRegSaidaBP._obter(vIdEmpresa, vCodRegSaida, vCodSeq, vCodFaixa)
            'Completa Objetos com o banco

            If Not CodRegSaida Is Nothing Then
                CodRegSaida.IcSincronizando = True
                CodRegSaida.DefinirBDados(LocalBDados)
                CodRegSaida._salvar()
            End If
            ' Cleared even when the server had no matching record.
            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            'NÍVEL 1 DE TRATAMENTO DE ERROS - Prevê falha no envio dos dados  
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CodRegSaida", Ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.EXC_EXCEPTION, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)

            'Tratamento para erros de queda de conexao inerente ao voip
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw Ex
            End If
            If Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw Ex
            End If
            Return False

        End Try
        'NÍVEL 1 DE TRATAMENTO DE ERROS - Fim 
    End Function


    ''' <summary>
    ''' [XE "ColetaDeSangria:Receber"] Sincroniza ColetaDeSangria no PDV
    ''' </summary>
    ''' <param name="SincronizacaoBO">Classe BO de ColetaDeSangria</param>
    Private Function _receberColetaDeSangria(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        ' Copies one cash pickup, keyed by company and pickup id. It follows the same flow and
        ' error rules as _receberCidade.
        Dim ColetaDeSangriaBP As ColetaDeSangriaBP
        Dim ColetaDeSangriaBPLocal As ColetaDeSangriaBP
        Dim vLista() As String
        Dim vIdEmpresa As String
        Dim vIdColeta As String
        Dim ColetaDeSangria As ColetaDeSangriaBO = Nothing

        'NÍVEL 1 DE TRATAMENTO DE ERROS - Início 
        Try

            'Busca Banco de dados 
            ColetaDeSangriaBP = New ColetaDeSangriaBP(ServidorBDados, usuarioVO)
            ColetaDeSangriaBPLocal = New ColetaDeSangriaBP(LocalBDados, usuarioVO)

            'Objetos
            'Inicia objeto com o banco      
            ColetaDeSangria = New ColetaDeSangriaBO(LocalBDados)
            vLista = SincronizacaoBO.DsChave.Split(";")

            ' For example, "1;77" gives vIdEmpresa "1" and vIdColeta "77". A single-field key
            ' fails at vLista(1).
            vIdEmpresa = vLista(0)
            vIdColeta = vLista(1)

            ColetaDeSangria = ColetaDeSangriaBP._obter(vIdEmpresa, vIdColeta)
            'Completa Objetos com o banco

            If Not ColetaDeSangria Is Nothing Then
                ColetaDeSangria.IcSincronizando = True
                ColetaDeSangria.DefinirBDados(LocalBDados)
                ColetaDeSangria._salvar()
            End If
            ' Cleared even when the server had no such pickup.
            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            'NÍVEL 1 DE TRATAMENTO DE ERROS - Prevê falha no envio dos dados  
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ColetaDeSangria", Ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.EXC_EXCEPTION, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)

            'Tratamento para erros de queda de conexao inerente ao voip
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw Ex
            End If
            If Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw Ex
            End If
            Return False

        End Try
        'NÍVEL 1 DE TRATAMENTO DE ERROS - Fim 
    End Function


    ''' <summary>
    ''' [XE "ComandaEletronica:Receber"] Sincroniza ComandaEletronica no PDV
    ''' </summary>
    ''' <param name="SincronizacaoBO">Classe BO de ComandaEletronica</param>
    Private Function _receberComandaEletronica(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        ' Copies one electronic order tab. It follows the same flow and error rules as
        ' _receberCidade.
        Dim ComandaEletronicaBP As ComandaEletronicaBP
        Dim ComandaEletronicaBPLocal As ComandaEletronicaBP
        Dim vLista() As String
        Dim vIdInstanciaPDV As String
        Dim vCodEmissor As String
        Dim ComandaEletronica As ComandaEletronicaBO = Nothing

        'NÍVEL 1 DE TRATAMENTO DE ERROS - Início 
        Try

            'Busca Banco de dados 
            ComandaEletronicaBP = New ComandaEletronicaBP(ServidorBDados, usuarioVO)
            ComandaEletronicaBPLocal = New ComandaEletronicaBP(LocalBDados, usuarioVO)

            'Objetos
            'Inicia objeto com o banco      
            ComandaEletronica = New ComandaEletronicaBO(LocalBDados)
            vLista = SincronizacaoBO.DsChave.Split(";")

            ' Here the first field is the PDV instance, not the company as in most tables in this
            ' class, and the second is the issuer code. For example, "4;12" gives vIdInstanciaPDV
            ' "4" and vCodEmissor "12".
            vIdInstanciaPDV = vLista(0)
            vCodEmissor = vLista(1)

            ComandaEletronica = ComandaEletronicaBP._obter(vIdInstanciaPDV, vCodEmissor)
            'Completa Objetos com o banco

            If Not ComandaEletronica Is Nothing Then
                ComandaEletronica.IcSincronizando = True
                ComandaEletronica.DefinirBDados(LocalBDados)
                ComandaEletronica._salvar()
            End If
            ' Cleared even when the server had no such tab.
            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            'NÍVEL 1 DE TRATAMENTO DE ERROS - Prevê falha no envio dos dados  
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ComandaEletronica", Ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.EXC_EXCEPTION, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)

            'Tratamento para erros de queda de conexao inerente ao voip
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw Ex
            End If
            If Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw Ex
            End If
            Return False

        End Try
        'NÍVEL 1 DE TRATAMENTO DE ERROS - Fim 
    End Function


    ''' <summary>
    ''' [XE "ComboProduto:Receber"] Sincroniza ComboProduto no PDV
    ''' </summary>
    ''' <param name="SincronizacaoBO">Classe BO de ComboProduto</param>
    Private Function _receberComboProduto(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        ' Copies one product combo, keyed by company and combo code. It follows the same flow and
        ' error rules as _receberCidade.
        Dim ComboProdutoBP As ComboProdutoBP
        Dim ComboProdutoBPLocal As ComboProdutoBP
        Dim vLista() As String
        Dim vIdEmpresa As String
        Dim vCodComboProduto As String
        Dim ComboProduto As ComboProdutoBO = Nothing

        'NÍVEL 1 DE TRATAMENTO DE ERROS - Início 
        Try

            'Busca Banco de dados 
            ComboProdutoBP = New ComboProdutoBP(ServidorBDados, usuarioVO)
            ComboProdutoBPLocal = New ComboProdutoBP(LocalBDados, usuarioVO)

            'Objetos
            'Inicia objeto com o banco      
            ComboProduto = New ComboProdutoBO(LocalBDados)
            vLista = SincronizacaoBO.DsChave.Split(";")

            ' For example, "1;8" gives vIdEmpresa "1" and vCodComboProduto "8".
            vIdEmpresa = vLista(0)
            vCodComboProduto = vLista(1)

            ComboProduto = ComboProdutoBP._obter(vIdEmpresa, vCodComboProduto)
            'Completa Objetos com o banco

            If Not ComboProduto Is Nothing Then
                ComboProduto.IcSincronizando = True
                ComboProduto.DefinirBDados(LocalBDados)
                ComboProduto._salvar()
            End If
            ' Cleared even when the server had no such combo.
            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            'NÍVEL 1 DE TRATAMENTO DE ERROS - Prevê falha no envio dos dados  
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ComboProduto", Ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.EXC_EXCEPTION, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)

            'Tratamento para erros de queda de conexao inerente ao voip
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw Ex
            End If
            If Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw Ex
            End If
            Return False

        End Try
        'NÍVEL 1 DE TRATAMENTO DE ERROS - Fim 
    End Function


    ''' <summary>
    ''' [XE "Computador:Receber"] Sincroniza Computador no PDV
    ''' </summary>
    ''' <param name="SincronizacaoBO">Classe BO de Computador</param>
    Private Function _receberComputador(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        ' Copies one computer record. It follows the same flow and error rules as _receberCidade.
        Dim ComputadorBP As ComputadorBP
        Dim ComputadorBPLocal As ComputadorBP
        Dim vLista() As String
        Dim vIdEmpresa As String
        Dim vIdEmpDAV As String
        Dim vIdInstanciaPDV As String
        Dim Computador As ComputadorBO = Nothing

        'NÍVEL 1 DE TRATAMENTO DE ERROS - Início 
        Try

            'Busca Banco de dados 
            ComputadorBP = New ComputadorBP(ServidorBDados, usuarioVO)
            ComputadorBPLocal = New ComputadorBP(LocalBDados, usuarioVO)

            'Objetos
            'Inicia objeto com o banco      
            Computador = New ComputadorBO(LocalBDados)
            vLista = SincronizacaoBO.DsChave.Split(";")

            ' Three fields in order: company, vIdEmpDAV and PDV instance. For example, "1;2;4"
            ' gives 1, 2 and 4. A two-field key fails at vLista(2).
            vIdEmpresa = vLista(0)
            vIdEmpDAV = vLista(1)
            vIdInstanciaPDV = vLista(2)

            Computador = ComputadorBP._obter(vIdEmpresa, vIdEmpDAV, vIdInstanciaPDV)
            'Completa Objetos com o banco

            If Not Computador Is Nothing Then
                Computador.IcSincronizando = True
                Computador.DefinirBDados(LocalBDados)
                Computador._salvar()
            End If
            ' Cleared even when the server had no such computer.
            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            'NÍVEL 1 DE TRATAMENTO DE ERROS - Prevê falha no envio dos dados  
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Computador", Ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.EXC_EXCEPTION, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)

            'Tratamento para erros de queda de conexao inerente ao voip
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw Ex
            End If
            If Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw Ex
            End If
            Return False

        End Try
        'NÍVEL 1 DE TRATAMENTO DE ERROS - Fim 
    End Function


    ''' <summary>
    ''' [XE "ConBan:Receber"] Sincroniza ConBan no PDV
    ''' </summary>
    ''' <param name="SincronizacaoBO">Classe BO de ConBan</param>
    Private Function _receberConBan(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        ' Copies one bank reconciliation line, which needs a four-part key. It follows the same
        ' flow and error rules as _receberCidade.
        Dim ConBanBP As ConBanBP
        Dim ConBanBPLocal As ConBanBP
        Dim vLista() As String
        Dim vIdEmpresa As String
        Dim vIdCntBan As String
        Dim vNrLin As String
        Dim vCodMotivo As String
        Dim ConBan As ConBanBO = Nothing

        'NÍVEL 1 DE TRATAMENTO DE ERROS - Início 
        Try

            'Busca Banco de dados 
            ConBanBP = New ConBanBP(ServidorBDados, usuarioVO)
            ConBanBPLocal = New ConBanBP(LocalBDados, usuarioVO)

            'Objetos
            'Inicia objeto com o banco      
            ConBan = New ConBanBO(LocalBDados)
            vLista = SincronizacaoBO.DsChave.Split(";")

            ' The fields are company, vIdCntBan, vNrLin and vCodMotivo, in that order. For
            ' example, "1;3;15;2" gives 1, 3, 15 and 2. All four fields must be present or
            ' vLista(3) throws.
            vIdEmpresa = vLista(0)
            vIdCntBan = vLista(1)
            vNrLin = vLista(2)
            vCodMotivo = vLista(3)

            ConBan = ConBanBP._obter(vIdEmpresa, vIdCntBan, vNrLin, vCodMotivo)
            'Completa Objetos com o banco

            If Not ConBan Is Nothing Then
                ConBan.IcSincronizando = True
                ConBan.DefinirBDados(LocalBDados)
                ConBan._salvar()
            End If
            ' Cleared even when the server had no such line.
            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            'NÍVEL 1 DE TRATAMENTO DE ERROS - Prevê falha no envio dos dados  
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ConBan", Ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.EXC_EXCEPTION, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)

            'Tratamento para erros de queda de conexao inerente ao voip
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw Ex
            End If
            If Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw Ex
            End If
            Return False

        End Try
        'NÍVEL 1 DE TRATAMENTO DE ERROS - Fim 
    End Function


    ''' <summary>
    ''' [XE "ConciliacaoEstoqueSisTubulacao:Receber"] Sincroniza ConciliacaoEstoqueSisTubulacao no PDV
    ''' </summary>
    ''' <param name="SincronizacaoBO">Classe BO de ConciliacaoEstoqueSisTubulacao</param>
    Private Function _receberConciliacaoEstoqueSisTubulacao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        ' Copies one pipe stock reconciliation. It follows the same flow and error rules as
        ' _receberCidade.
        Dim ConciliacaoEstoqueSisTubulacaoBP As ConciliacaoEstoqueSisTubulacaoBP
        Dim ConciliacaoEstoqueSisTubulacaoBPLocal As ConciliacaoEstoqueSisTubulacaoBP
        Dim vLista() As String
        Dim vIdInstanciaPDV As String
        Dim vIdBico As String
        Dim vDtMedicao As String
        Dim ConciliacaoEstoqueSisTubulacao As ConciliacaoEstoqueSisTubulacaoBO = Nothing

        'NÍVEL 1 DE TRATAMENTO DE ERROS - Início 
        Try

            'Busca Banco de dados 
            ConciliacaoEstoqueSisTubulacaoBP = New ConciliacaoEstoqueSisTubulacaoBP(ServidorBDados, usuarioVO)
            ConciliacaoEstoqueSisTubulacaoBPLocal = New ConciliacaoEstoqueSisTubulacaoBP(LocalBDados, usuarioVO)

            'Objetos
            'Inicia objeto com o banco      
            ConciliacaoEstoqueSisTubulacao = New ConciliacaoEstoqueSisTubulacaoBO(LocalBDados)
            vLista = SincronizacaoBO.DsChave.Split(";")

            ' The order is PDV instance, nozzle, then measurement date last. The tank
            ' reconciliation puts the date second, so the two key layouts must not be swapped. The
            ' date is passed on as text and is not parsed here.
            vIdInstanciaPDV = vLista(0)
            vIdBico = vLista(1)
            vDtMedicao = vLista(2)

            ConciliacaoEstoqueSisTubulacao = ConciliacaoEstoqueSisTubulacaoBP._obter(vIdInstanciaPDV, vIdBico, vDtMedicao)
            'Completa Objetos com o banco

            If Not ConciliacaoEstoqueSisTubulacao Is Nothing Then
                ConciliacaoEstoqueSisTubulacao.IcSincronizando = True
                ConciliacaoEstoqueSisTubulacao.DefinirBDados(LocalBDados)
                ConciliacaoEstoqueSisTubulacao._salvar()
            End If
            ' Cleared even when the server had no such measurement.
            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            'NÍVEL 1 DE TRATAMENTO DE ERROS - Prevê falha no envio dos dados  
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ConciliacaoEstoqueSisTubulacao", Ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.EXC_EXCEPTION, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)

            'Tratamento para erros de queda de conexao inerente ao voip
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw Ex
            End If
            If Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw Ex
            End If
            Return False

        End Try
        'NÍVEL 1 DE TRATAMENTO DE ERROS - Fim 
    End Function


    ''' <summary>
    ''' [XE "ConciliacaoEstoqueTanques:Receber"] Sincroniza ConciliacaoEstoqueTanques no PDV
    ''' </summary>
    ''' <param name="SincronizacaoBO">Classe BO de ConciliacaoEstoqueTanques</param>
    Private Function _receberConciliacaoEstoqueTanques(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        ' Copies one tank stock reconciliation. It follows the same flow and error rules as
        ' _receberCidade.
        Dim ConciliacaoEstoqueTanquesBP As ConciliacaoEstoqueTanquesBP
        Dim ConciliacaoEstoqueTanquesBPLocal As ConciliacaoEstoqueTanquesBP
        Dim vLista() As String
        Dim vIdInstanciaPDV As String
        Dim vDtMedicao As String
        Dim vIdTanque As String
        Dim ConciliacaoEstoqueTanques As ConciliacaoEstoqueTanquesBO = Nothing

        'NÍVEL 1 DE TRATAMENTO DE ERROS - Início 
        Try

            'Busca Banco de dados 
            ConciliacaoEstoqueTanquesBP = New ConciliacaoEstoqueTanquesBP(ServidorBDados, usuarioVO)
            ConciliacaoEstoqueTanquesBPLocal = New ConciliacaoEstoqueTanquesBP(LocalBDados, usuarioVO)

            'Objetos
            'Inicia objeto com o banco      
            ConciliacaoEstoqueTanques = New ConciliacaoEstoqueTanquesBO(LocalBDados)
            vLista = SincronizacaoBO.DsChave.Split(";")

            ' The order is PDV instance, measurement date, then tank. This differs from the pipe
            ' reconciliation, where the date is last. The date stays as text here.
            vIdInstanciaPDV = vLista(0)
            vDtMedicao = vLista(1)
            vIdTanque = vLista(2)

            ConciliacaoEstoqueTanques = ConciliacaoEstoqueTanquesBP._obter(vIdInstanciaPDV, vDtMedicao, vIdTanque)
            'Completa Objetos com o banco

            If Not ConciliacaoEstoqueTanques Is Nothing Then
                ConciliacaoEstoqueTanques.IcSincronizando = True
                ConciliacaoEstoqueTanques.DefinirBDados(LocalBDados)
                ConciliacaoEstoqueTanques._salvar()
            End If
            ' Cleared even when the server had no such measurement.
            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            'NÍVEL 1 DE TRATAMENTO DE ERROS - Prevê falha no envio dos dados  
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ConciliacaoEstoqueTanques", Ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.EXC_EXCEPTION, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)

            'Tratamento para erros de queda de conexao inerente ao voip
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw Ex
            End If
            If Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw Ex
            End If
            Return False

        End Try
        'NÍVEL 1 DE TRATAMENTO DE ERROS - Fim 
    End Function


    ''' <summary>
    ''' [XE "ConciliacaoOFX:Receber"] Sincroniza ConciliacaoOFX no PDV
    ''' </summary>
    ''' <param name="SincronizacaoBO">Classe BO de ConciliacaoOFX</param>
    Private Function _receberConciliacaoOFX(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        ' Copies one OFX reconciliation, keyed by company and reconciliation id. It follows the
        ' same flow and error rules as _receberCidade.
        Dim ConciliacaoOFXBP As ConciliacaoOFXBP
        Dim ConciliacaoOFXBPLocal As ConciliacaoOFXBP
        Dim vLista() As String
        Dim vIdEmpresa As String
        Dim vIdConcilia As String
        Dim ConciliacaoOFX As ConciliacaoOFXBO = Nothing

        'NÍVEL 1 DE TRATAMENTO DE ERROS - Início 
        Try

            'Busca Banco de dados 
            ConciliacaoOFXBP = New ConciliacaoOFXBP(ServidorBDados, usuarioVO)
            ConciliacaoOFXBPLocal = New ConciliacaoOFXBP(LocalBDados, usuarioVO)

            'Objetos
            'Inicia objeto com o banco      
            ConciliacaoOFX = New ConciliacaoOFXBO(LocalBDados)
            vLista = SincronizacaoBO.DsChave.Split(";")

            ' For example, "1;500" gives vIdEmpresa "1" and vIdConcilia "500". A single-field key
            ' fails at vLista(1) and the entry is kept.
            vIdEmpresa = vLista(0)
            vIdConcilia = vLista(1)

            ConciliacaoOFX = ConciliacaoOFXBP._obter(vIdEmpresa, vIdConcilia)
            'Completa Objetos com o banco

            If Not ConciliacaoOFX Is Nothing Then
                ConciliacaoOFX.IcSincronizando = True
                ConciliacaoOFX.DefinirBDados(LocalBDados)
                ConciliacaoOFX._salvar()
            End If
            ' Cleared even when the server had no such reconciliation.
            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            'NÍVEL 1 DE TRATAMENTO DE ERROS - Prevê falha no envio dos dados  
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ConciliacaoOFX", Ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.EXC_EXCEPTION, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)

            'Tratamento para erros de queda de conexao inerente ao voip
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw Ex
            End If
            If Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw Ex
            End If
            Return False

        End Try
        'NÍVEL 1 DE TRATAMENTO DE ERROS - Fim 
    End Function


End Class
