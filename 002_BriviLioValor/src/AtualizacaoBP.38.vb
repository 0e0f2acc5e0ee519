' Copies single records from the local database to the server database, one pending
' synchronization entry at a time, with one private function per table that all follow the same
' steps. Each function splits the entry's semicolon-separated DsChave into key fields, loads the
' row through a BP built on LocalBDados, rebinds the loaded object to the server BP's BDados and
' saves it, then removes the entry with _excluirSincronizacaoLocal. The functions share the
' class's LocalBDados, ServidorBDados, usuarioVO, the Andamento event and
' _excluirSincronizacaoLocal. A True result means the entry was handled and removed. False means
' the error was reported and logged and the entry was left in place, while the two connection-loss
' messages are rethrown instead.
#Region "IMPORTS"

Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Logs
Imports BriviLio.Valor.BD.Framework
Imports BriviLio.Valor.Comum.DML
Imports BriviLio.Valor.Comum.UTIL
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Text.RegularExpressions.Regex
Imports BriviLio.Valor.PAF
Imports System.Net.WebRequestMethods
Imports BriviLio.Valor.Comum.Sincronizacao
Imports BriviLio.Valor.Comum.WebService
Imports System.ServiceModel
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports DFe.Utils

Imports BriviLio.Valor.Entidade.RG1755
Imports BriviLio.Valor.Comum.S3SINC

#End Region

Partial Public Class AtualizacaoBP

#Region "SINCRONIZACAO"

#Region "ENVIAR PARA O SERVIDOR"

#Region "Cidade"
    ''' <summary>
    ''' Pushes one Cidade row to the server; SincronizacaoBO supplies both the key in DsChave and
    ''' the IdSincronizacao to delete, while the two counters are used only in the Andamento error
    ''' report.
    ''' </summary>
    Private Function _enviarCidade(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim DsChave() As String
        Dim CCodIbge As String
        Dim Cidade As CidadeBO

        Try

            Dim CidadeBPLocal As New CidadeBP(LocalBDados, usuarioVO)
            ' The server BP is used only to hand its BDados to the loaded object; no read goes
            ' through it.
            Dim CidadeBPServidor As New CidadeBP(ServidorBDados, usuarioVO)
            Cidade = New CidadeBO(CidadeBPServidor.BDados)

            ' The key has a single field: with "3550308" the whole string becomes CCodIbge, and
            ' any text after a ';' is ignored.
            DsChave = SincronizacaoBO.DsChave.Split(";")
            CCodIbge = DsChave(0)

            ' The read comes from the local database because CidadeBPLocal was built on
            ' LocalBDados.
            Cidade = CidadeBPLocal._obter(CCodIbge)
            ' A missing local row is not treated as an error: the save is skipped, but the entry
            ' is still deleted and True returned, so it does not stay pending.
            If Cidade IsNot Nothing Then
                Cidade.IcSincronizando = True
                ' Rebinding to the server's BDados is the step that points the following _salvar
                ' at the server rather than back at the local database the object came from.
                Cidade.DefinirBDados(CidadeBPServidor.BDados)
                Cidade._salvar()
            End If

            ' The entry is deleted only after _salvar returns; if the save throws, this line is
            ' skipped and the entry stays in the local table.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, $"Enviando para Servidor da Tabela Cidade", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Only these two texts, found as substrings of ex.Message, propagate to the caller;
            ' they describe a closed connection and a connection dropped by the remote host. Any
            ' other error ends as a False return after being reported and logged.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try

    End Function
#End Region

#Region "Cliente"
    ''' <summary>
    ''' Same steps as _enviarCidade for a Cliente row, whose key needs two fields.
    ''' </summary>
    Private Function _enviarCliente(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim DsChave() As String
        Dim CIdEmpresa, CIdCliente As String
        Dim Cliente As ClienteBO

        Try

            Dim ClienteBPLocal As New ClienteBP(LocalBDados, usuarioVO)
            Dim ClienteBPServidor As New ClienteBP(ServidorBDados, usuarioVO)
            Cliente = New ClienteBO(ClienteBPServidor.BDados)

            ' Key order is company, then client: "1;25" gives CIdEmpresa "1" and CIdCliente "25".
            ' A key with one field makes DsChave(1) throw IndexOutOfRangeException, which the
            ' Catch turns into False with the entry kept.
            DsChave = SincronizacaoBO.DsChave.Split(";")
            CIdEmpresa = DsChave(0)
            CIdCliente = DsChave(1)

            Cliente = ClienteBPLocal._obter(CIdEmpresa, CIdCliente)
            If Cliente IsNot Nothing Then
                ' The flag is set on the loaded object before the save, so the server write runs
                ' with IcSincronizando already True.
                Cliente.IcSincronizando = True
                Cliente.DefinirBDados(ClienteBPServidor.BDados)
                Cliente._salvar()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The Erro event fires before the log write and before the rethrow test, so a
            ' connection loss is reported to the listener too, with the processed and total counts
            ' passed through unchanged.
            RaiseEvent Andamento(QtRegistroProcessado, $"Enviando para Servidor da Tabela Cliente", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try

    End Function
#End Region

#Region "ClienteFidelidade"
    ''' <summary>
    ''' Sends a ClienteFidelidade row, identified by one id with no company field.
    ''' </summary>
    Private Function _enviarClienteFidelidade(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim DsChave() As String
        Dim CIdClienteFidelidade As String
        Dim ClienteFidelidade As ClienteFidelidadeBO

        Try

            Dim ClienteFidelidadeBPLocal As New ClienteFidelidadeBP(LocalBDados, usuarioVO)
            Dim ClienteFidelidadeBPServidor As New ClienteFidelidadeBP(ServidorBDados, usuarioVO)
            ClienteFidelidade = New ClienteFidelidadeBO(ClienteFidelidadeBPServidor.BDados)

            DsChave = SincronizacaoBO.DsChave.Split(";")
            ' Only DsChave(0) is read; a key such as "7;9" still loads id "7".
            CIdClienteFidelidade = DsChave(0)

            ClienteFidelidade = ClienteFidelidadeBPLocal._obter(CIdClienteFidelidade)
            ' A Nothing result from the local read writes nothing to the server, yet the entry is
            ' still removed as handled.
            If ClienteFidelidade IsNot Nothing Then
                ClienteFidelidade.IcSincronizando = True
                ClienteFidelidade.DefinirBDados(ClienteFidelidadeBPServidor.BDados)
                ClienteFidelidade._salvar()
            End If

            ' Reached only when the split, the local read and, for a found row, the server save
            ' all succeeded.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, $"Enviando para Servidor da Tabela ClienteFidelidade", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try

    End Function
#End Region

#Region "CodRegSaida"
    ''' <summary>
    ''' Sends a CodRegSaida row identified by four key fields.
    ''' </summary>
    Private Function _enviarCodRegSaida(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim DsChave() As String
        Dim CsSerie, CIdEmpresa, CsModelo, CsSubSerie As String
        Dim CodRegSaida As CodRegSaidaBO

        Try

            Dim CodRegSaidaBPLocal As New CodRegSaidaBP(LocalBDados, usuarioVO)
            Dim CodRegSaidaBPServidor As New CodRegSaidaBP(ServidorBDados, usuarioVO)
            CodRegSaida = New CodRegSaidaBO(CodRegSaidaBPServidor.BDados)

            ' The company is not first here: the order is series, company, model, sub-series, so
            ' "1;2;65;0" gives CsSerie "1", CIdEmpresa "2", CsModelo "65" and CsSubSerie "0". The
            ' same order is passed to _obter, so the key must have been built with it.
            DsChave = SincronizacaoBO.DsChave.Split(";")
            CsSerie = DsChave(0)
            CIdEmpresa = DsChave(1)
            CsModelo = DsChave(2)
            CsSubSerie = DsChave(3)

            ' Fewer than four fields fail at the split step above, before any database access, and
            ' yield False.
            CodRegSaida = CodRegSaidaBPLocal._obter(CsSerie, CIdEmpresa, CsModelo, CsSubSerie)
            If CodRegSaida IsNot Nothing Then
                CodRegSaida.IcSincronizando = True
                CodRegSaida.DefinirBDados(CodRegSaidaBPServidor.BDados)
                CodRegSaida._salvar()
            End If

            ' Removing the entry by IdSincronizacao, not by key, deletes just this entry even if
            ' other entries name the same row.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, $"Enviando para Servidor da Tabela CodRegSaida", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try

    End Function
#End Region

#Region "ColetaDeSangria"
    ''' <summary>
    ''' Sends a ColetaDeSangria row identified by company and collection id.
    ''' </summary>
    Private Function _enviarColetaDeSangria(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim DsChave() As String
        Dim CIdEmpresa, CIdColetaDeSangria As String
        Dim ColetaDeSangria As ColetaDeSangriaBO

        Try

            Dim ColetaDeSangriaBPLocal As New ColetaDeSangriaBP(LocalBDados, usuarioVO)
            Dim ColetaDeSangriaBPServidor As New ColetaDeSangriaBP(ServidorBDados, usuarioVO)
            ColetaDeSangria = New ColetaDeSangriaBO(ColetaDeSangriaBPServidor.BDados)

            DsChave = SincronizacaoBO.DsChave.Split(";")
            ' "3;104" gives CIdEmpresa "3" and CIdColetaDeSangria "104"; both stay strings and are
            ' passed to _obter unconverted.
            CIdEmpresa = DsChave(0)
            CIdColetaDeSangria = DsChave(1)

            ColetaDeSangria = ColetaDeSangriaBPLocal._obter(CIdEmpresa, CIdColetaDeSangria)
            If ColetaDeSangria IsNot Nothing Then
                ColetaDeSangria.IcSincronizando = True
                ' The object keeps the values read locally; only its BDados changes before the
                ' save.
                ColetaDeSangria.DefinirBDados(ColetaDeSangriaBPServidor.BDados)
                ColetaDeSangria._salvar()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, $"Enviando para Servidor da Tabela ColetaDeSangria", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' A rethrow here leaves the entry undeleted, as does a False return, because both
            ' paths skip _excluirSincronizacaoLocal.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try

    End Function
#End Region

#Region "ComandaEletronica"
    ''' <summary>
    ''' Sends a ComandaEletronica row keyed by its id and a number, without a company field.
    ''' </summary>
    Private Function _enviarComandaEletronica(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim DsChave() As String
        Dim CIdComandaEletronica, CNumero As String
        Dim ComandaEletronica As ComandaEletronicaBO

        Try

            Dim ComandaEletronicaBPLocal As New ComandaEletronicaBP(LocalBDados, usuarioVO)
            Dim ComandaEletronicaBPServidor As New ComandaEletronicaBP(ServidorBDados, usuarioVO)
            ComandaEletronica = New ComandaEletronicaBO(ComandaEletronicaBPServidor.BDados)

            DsChave = SincronizacaoBO.DsChave.Split(";")
            ' "4;120" gives CIdComandaEletronica "4" and CNumero "120"; the two must arrive in
            ' this order for _obter to find the row.
            CIdComandaEletronica = DsChave(0)
            CNumero = DsChave(1)

            ComandaEletronica = ComandaEletronicaBPLocal._obter(CIdComandaEletronica, CNumero)
            If ComandaEletronica IsNot Nothing Then
                ComandaEletronica.IcSincronizando = True
                ComandaEletronica.DefinirBDados(ComandaEletronicaBPServidor.BDados)
                ComandaEletronica._salvar()
            End If

            ' The entry is removed whether or not a row was found, so True does not prove that
            ' anything reached the server.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, $"Enviando para Servidor da Tabela ComandaEletronica", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try

    End Function
#End Region

#Region "ComboProduto"
    ''' <summary>
    ''' Sends a ComboProduto row, keyed by combo id and product id.
    ''' </summary>
    Private Function _enviarComboProduto(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim DsChave() As String
        Dim CIdComboProduto, CIdProduto As String
        Dim ComboProduto As ComboProdutoBO

        Try

            Dim ComboProdutoBPLocal As New ComboProdutoBP(LocalBDados, usuarioVO)
            Dim ComboProdutoBPServidor As New ComboProdutoBP(ServidorBDados, usuarioVO)
            ComboProduto = New ComboProdutoBO(ComboProdutoBPServidor.BDados)

            DsChave = SincronizacaoBO.DsChave.Split(";")
            ' Combo id comes first and product id second; a key with the two swapped would make
            ' _obter look up another row, and if that finds nothing the entry is deleted with True
            ' and no data sent.
            CIdComboProduto = DsChave(0)
            CIdProduto = DsChave(1)

            ComboProduto = ComboProdutoBPLocal._obter(CIdComboProduto, CIdProduto)
            If ComboProduto IsNot Nothing Then
                ComboProduto.IcSincronizando = True
                ComboProduto.DefinirBDados(ComboProdutoBPServidor.BDados)
                ' A failure inside _salvar lands in the Catch below, keeping the entry and
                ' returning False unless it is one of the two connection messages.
                ComboProduto._salvar()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, $"Enviando para Servidor da Tabela ComboProduto", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try

    End Function
#End Region

#Region "Computador"
    ''' <summary>
    ''' Sends a Computador row whose key has three fields.
    ''' </summary>
    Private Function _enviarComputador(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim DsChave() As String
        Dim CIdEmpresa, CIdComputador, CCdChave As String
        Dim Computador As ComputadorBO

        Try

            Dim ComputadorBPLocal As New ComputadorBP(LocalBDados, usuarioVO)
            Dim ComputadorBPServidor As New ComputadorBP(ServidorBDados, usuarioVO)
            Computador = New ComputadorBO(ComputadorBPServidor.BDados)

            DsChave = SincronizacaoBO.DsChave.Split(";")
            ' "1;5;AB" gives CIdEmpresa "1", CIdComputador "5" and CCdChave "AB"; the third field
            ' is part of the lookup, so two entries differing only there address different rows.
            CIdEmpresa = DsChave(0)
            CIdComputador = DsChave(1)
            CCdChave = DsChave(2)

            Computador = ComputadorBPLocal._obter(CIdEmpresa, CIdComputador, CCdChave)
            If Computador IsNot Nothing Then
                Computador.IcSincronizando = True
                ' The object is switched to the server BDados after the flag is set and before the
                ' save; the save must come last for the write to reach the server.
                Computador.DefinirBDados(ComputadorBPServidor.BDados)
                Computador._salvar()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, $"Enviando para Servidor da Tabela Computador", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try

    End Function
#End Region

#Region "ConBan"
    ''' <summary>
    ''' Sends a ConBan row keyed by four fields, all kept as strings.
    ''' </summary>
    Private Function _enviarConBan(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim DsChave() As String
        Dim CIdEmpresa, CIdConBan, CIsdSerieECF, COpBorderou As String
        Dim ConBan As ConBanBO

        Try

            Dim ConBanBPLocal As New ConBanBP(LocalBDados, usuarioVO)
            Dim ConBanBPServidor As New ConBanBP(ServidorBDados, usuarioVO)
            ConBan = New ConBanBO(ConBanBPServidor.BDados)

            DsChave = SincronizacaoBO.DsChave.Split(";")
            ' Order is company, ConBan id, ECF series, borderou option, matching the argument
            ' order of _obter; "1;10;X;0" gives "1", "10", "X" and "0".
            CIdEmpresa = DsChave(0)
            CIdConBan = DsChave(1)
            CIsdSerieECF = DsChave(2)
            COpBorderou = DsChave(3)

            ConBan = ConBanBPLocal._obter(CIdEmpresa, CIdConBan, CIsdSerieECF, COpBorderou)
            If ConBan IsNot Nothing Then
                ConBan.IcSincronizando = True
                ConBan.DefinirBDados(ConBanBPServidor.BDados)
                ConBan._salvar()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            ' True is returned only after the local entry is deleted, so a failure in
            ' _excluirSincronizacaoLocal itself also comes back as False through the Catch.
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, $"Enviando para Servidor da Tabela ConBan", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try

    End Function
#End Region

#Region "ConciliacaoEstoqueSisTubulacao"
    ''' <summary>
    ''' Sends a ConciliacaoEstoqueSisTubulacao row keyed by company, system option and movement
    ''' date.
    ''' </summary>
    Private Function _enviarConciliacaoEstoqueSisTubulacao(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim DsChave() As String
        Dim CIdEmpresa, COpSistema, CDtMovimento As String
        Dim ConciliacaoEstoqueSisTubulacao As ConciliacaoEstoqueSisTubulacaoBO

        Try

            Dim ConciliacaoEstoqueSisTubulacaoBPLocal As New ConciliacaoEstoqueSisTubulacaoBP(LocalBDados, usuarioVO)
            Dim ConciliacaoEstoqueSisTubulacaoBPServidor As New ConciliacaoEstoqueSisTubulacaoBP(ServidorBDados, usuarioVO)
            ConciliacaoEstoqueSisTubulacao = New ConciliacaoEstoqueSisTubulacaoBO(ConciliacaoEstoqueSisTubulacaoBPServidor.BDados)

            DsChave = SincronizacaoBO.DsChave.Split(";")
            CIdEmpresa = DsChave(0)
            COpSistema = DsChave(1)
            ' The date stays the string stored in the key and is handed unparsed to _obter, so its
            ' text format must match what _obter expects for the lookup to find the row.
            CDtMovimento = DsChave(2)

            ConciliacaoEstoqueSisTubulacao = ConciliacaoEstoqueSisTubulacaoBPLocal._obter(CIdEmpresa, COpSistema, CDtMovimento)
            ' If the date text does not match a local row, the result is Nothing, and the entry is
            ' dropped without any server write.
            If ConciliacaoEstoqueSisTubulacao IsNot Nothing Then
                ConciliacaoEstoqueSisTubulacao.IcSincronizando = True
                ConciliacaoEstoqueSisTubulacao.DefinirBDados(ConciliacaoEstoqueSisTubulacaoBPServidor.BDados)
                ConciliacaoEstoqueSisTubulacao._salvar()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, $"Enviando para Servidor da Tabela ConciliacaoEstoqueSisTubulacao", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try

    End Function
#End Region

#Region "ConciliacaoEstoqueTanques"
    ''' <summary>
    ''' Sends a ConciliacaoEstoqueTanques row keyed by company, movement date and product code.
    ''' </summary>
    Private Function _enviarConciliacaoEstoqueTanques(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim DsChave() As String
        Dim CIdEmpresa, CDtMovimento, CcCodigoProduto As String
        Dim ConciliacaoEstoqueTanques As ConciliacaoEstoqueTanquesBO

        Try

            Dim ConciliacaoEstoqueTanquesBPLocal As New ConciliacaoEstoqueTanquesBP(LocalBDados, usuarioVO)
            Dim ConciliacaoEstoqueTanquesBPServidor As New ConciliacaoEstoqueTanquesBP(ServidorBDados, usuarioVO)
            ConciliacaoEstoqueTanques = New ConciliacaoEstoqueTanquesBO(ConciliacaoEstoqueTanquesBPServidor.BDados)

            DsChave = SincronizacaoBO.DsChave.Split(";")
            CIdEmpresa = DsChave(0)
            ' The date is the second field here, while in the ConciliacaoEstoqueSisTubulacao key
            ' it is third; a key read with the other table's order would pass the product code as
            ' the date.
            CDtMovimento = DsChave(1)
            CcCodigoProduto = DsChave(2)

            ConciliacaoEstoqueTanques = ConciliacaoEstoqueTanquesBPLocal._obter(CIdEmpresa, CDtMovimento, CcCodigoProduto)
            If ConciliacaoEstoqueTanques IsNot Nothing Then
                ConciliacaoEstoqueTanques.IcSincronizando = True
                ConciliacaoEstoqueTanques.DefinirBDados(ConciliacaoEstoqueTanquesBPServidor.BDados)
                ' After this save the server holds the row as read locally; the local copy itself
                ' is not changed by these steps.
                ConciliacaoEstoqueTanques._salvar()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, $"Enviando para Servidor da Tabela ConciliacaoEstoqueTanques", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try

    End Function
#End Region

#Region "ConciliacaoOFX"
    ''' <summary>
    ''' Sends a ConciliacaoOFX row keyed by company and OFX id.
    ''' </summary>
    Private Function _enviarConciliacaoOFX(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim DsChave() As String
        Dim CIdEmpresa, CIdOFX As String
        Dim ConciliacaoOFX As ConciliacaoOFXBO

        Try

            Dim ConciliacaoOFXBPLocal As New ConciliacaoOFXBP(LocalBDados, usuarioVO)
            Dim ConciliacaoOFXBPServidor As New ConciliacaoOFXBP(ServidorBDados, usuarioVO)
            ConciliacaoOFX = New ConciliacaoOFXBO(ConciliacaoOFXBPServidor.BDados)

            DsChave = SincronizacaoBO.DsChave.Split(";")
            ' "2;88" gives CIdEmpresa "2" and CIdOFX "88"; a missing second field throws inside
            ' the Try and ends as False.
            CIdEmpresa = DsChave(0)
            CIdOFX = DsChave(1)

            ConciliacaoOFX = ConciliacaoOFXBPLocal._obter(CIdEmpresa, CIdOFX)
            If ConciliacaoOFX IsNot Nothing Then
                ConciliacaoOFX.IcSincronizando = True
                ConciliacaoOFX.DefinirBDados(ConciliacaoOFXBPServidor.BDados)
                ConciliacaoOFX._salvar()
            End If

            ' The delete runs on LocalBDados through the class helper, while the save above ran on
            ' the server, so the two steps are not in one shared transaction in this code.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, $"Enviando para Servidor da Tabela ConciliacaoOFX", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Matching on message text means only these exact wordings abort the run; other
            ' connection errors with different text are counted as a single failed entry.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try

    End Function
#End Region

#End Region

#End Region

End Class
