' Each private function pushes one pending synchronization entry for a single table from the local
' database to the server. It splits the entry's semicolon-separated DsChave into the table's key
' fields, reads the record through a BP built on LocalBDados, rebinds that record to the
' connection of a BP built on ServidorBDados and saves it there, then deletes the local
' synchronization entry. All nine functions share LocalBDados, ServidorBDados and usuarioVO from
' the partial class and follow the same error contract. Success returns True. Most failures raise
' Andamento, write to the text log and return False. Failures whose message matches a
' closed-connection or remote-disconnect text are rethrown to the caller.
Imports System.Data.OleDb
Imports System.Math

Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class AtualizacaoBP

#Region "Eventos"
    ' Evento para informar o andamento das operações
#End Region

#Region "Métodos"

#Region "Métodos de envio de tabelas SO para o cliente"

#Region "Envio de Registro de Entrada de ICMS"

    ''' <summary>
    ''' Sends one local ICMS entry record to the server. DsChave must hold eight positional fields:
    ''' company, branch, book, document series (Byte), order, invoice branch, entity and operation
    ''' total. For example, "1;2;3;4;5;6;7;100" gives company 1, book 3, series 4, order 5 and total
    ''' 100. QtTotalDeRegistro and QtRegistroProcessado are only passed through to the Andamento
    ''' report on failure.
    ''' </summary>
    Private Function _enviarRegistroDeEntradaICMS(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim RegistroDeEntradaICMSBO As RegistroDeEntradaICMSBO = Nothing

        Dim Array As String()

        Try

            ' Two BPs of the same type are built, one per database. The local one reads the
            ' record, and the server one only supplies its BDados as the save target.
            Dim bRegistroDeEntradaPasta As New RegistroDeEntradaICMSBP(LocalBDados, usuarioVO)
            Dim bRegistroDeEntrada As New RegistroDeEntradaICMSBP(ServidorBDados, usuarioVO)


            RegistroDeEntradaICMSBO = New RegistroDeEntradaICMSBO(bRegistroDeEntrada.BDados)

            ' Fields are read purely by position. A key with fewer than eight fields throws
            ' IndexOutOfRangeException, and non-numeric text fails the conversions. Both failures
            ' land in the Catch and end with False, not a rethrow.
            Array = SincronizacaoBO.DsChave.Split(";")

            Dim vCempresaBO As Integer = CInt(Array(0))
            Dim vCfilialBO As Integer = CInt(Array(1))
            Dim vNuLivroBO As Integer = CInt(Array(2))
            ' Converting to Byte limits the series to 0 through 255. A value such as "300"
            ' overflows, the record is reported and logged, and the function returns False.
            Dim vCoSerieDeDocumentoBO As Byte = CType(Array(3), Byte)
            Dim vNuOrdem As Integer = CInt(Array(4))
            Dim vCfilialNota As Integer = CInt(Array(5))
            Dim vIdEntidade As Integer = CInt(Array(6))
            Dim vNuTotalDeOperacao As Decimal = CType(Array(7), Decimal)

            ' The lookup uses the local BP, so the record comes from the local database with the
            ' key fields in this exact order.
            RegistroDeEntradaICMSBO = bRegistroDeEntradaPasta._obter(vCempresaBO, vCfilialBO, vNuLivroBO, vCoSerieDeDocumentoBO, vNuOrdem, vCfilialNota, vIdEntidade, vNuTotalDeOperacao)
            ' If nothing matches the key locally, nothing is sent. The synchronization entry is
            ' still deleted below and True is returned, so a missing local record counts as done.
            If RegistroDeEntradaICMSBO IsNot Nothing Then
                RegistroDeEntradaICMSBO.IcSincronizando = True
                ' Rebinding must happen before _salvar. Without it the save would go to the local
                ' connection the record was read from.
                RegistroDeEntradaICMSBO.DefinirBDados(bRegistroDeEntrada.BDados)
                RegistroDeEntradaICMSBO._salvar()
            End If
            ' Deletion runs only after the save succeeds. If _salvar throws, execution jumps to
            ' the Catch and the entry stays queued locally.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch Excecao As Exception
            ' The counts are reported exactly as the caller passed them. Nothing here increments
            ' the processed count.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela RegistroDeEntradaICMS", Excecao.Message, AndamentoProcessamento.InformacaoAdicional, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", Excecao.Message, Excecao)

            ' The decision rests on matching the exception text. Only messages containing one of
            ' these two exact Portuguese fragments propagate, so the same failure reported in
            ' another wording returns False like any other error.
            If Excecao.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 _
            OrElse Excecao.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw Excecao
            Else
                Return False
            End If
        End Try
    End Function


#End Region

#Region "Envio de Registro de Saída de ICMS"

    ''' <summary>
    ''' Sends one local ICMS exit record. The key layout differs from the entry record: company,
    ''' branch, series (Byte), issue date, invoice branch, entity, order and total. For example,
    ''' "1;2;4;&lt;date&gt;;6;7;5;100" puts series 4 at position 2 and order 5 at position 6.
    ''' </summary>
    Private Function _enviarRegistroDeSaidaICMS(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim RegistroDeSaidaICMSBO As RegistroDeSaidaICMSBO = Nothing

        Dim Array As String()

        Try

            Dim bRegistroDeSaidaPasta As New RegistroDeSaidaICMSBP(LocalBDados, usuarioVO)
            Dim bRegistroDeSaida As New RegistroDeSaidaICMSBP(ServidorBDados, usuarioVO)


            RegistroDeSaidaICMSBO = New RegistroDeSaidaICMSBO(bRegistroDeSaida.BDados)

            Array = SincronizacaoBO.DsChave.Split(";")

            Dim vCempresaBO As Integer = CInt(Array(0))
            Dim vCfilialBO As Integer = CInt(Array(1))
            Dim vCoSerieDeDocumentoBO As Byte = CType(Array(2), Byte)
            ' The date text goes through CType, so it must parse under the current culture. Text
            ' that fails to parse makes the function return False.
            Dim vDtEmissao As Date = CType(Array(3), Date)
            Dim vCfilialNota As Integer = CInt(Array(4))
            Dim vIdEntidade As Integer = CInt(Array(5))
            Dim vNuOrdem As Integer = CInt(Array(6))
            Dim vNuTotalDeOperacao As Decimal = CType(Array(7), Decimal)

            ' The argument order passed to _obter follows this record's key, not the entry
            ' record's. Reusing the entry function's order would bind the fields to the wrong
            ' parameters.
            RegistroDeSaidaICMSBO = bRegistroDeSaidaPasta._obter(vCempresaBO, vCfilialBO, vCoSerieDeDocumentoBO, vDtEmissao, vCfilialNota, vIdEntidade, vNuOrdem, vNuTotalDeOperacao)
            If RegistroDeSaidaICMSBO IsNot Nothing Then
                RegistroDeSaidaICMSBO.IcSincronizando = True
                RegistroDeSaidaICMSBO.DefinirBDados(bRegistroDeSaida.BDados)
                ' The save runs on the server connection set just above, with the synchronizing
                ' flag already on.
                RegistroDeSaidaICMSBO._salvar()
            End If
            ' If no local record was found, only this deletion happens, which clears the queue
            ' entry without sending anything.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch Excecao As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela RegistroDeSaidaICMS", Excecao.Message, AndamentoProcessamento.InformacaoAdicional, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", Excecao.Message, Excecao)

            If Excecao.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 _
            OrElse Excecao.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' Rethrowing lets a dropped connection stop the caller instead of marking each
                ' remaining entry as failed one by one.
                Throw Excecao
            Else
                Return False
            End If
        End Try
    End Function


#End Region

#Region "Envio de Registro E2"

    ''' <summary>
    ''' Sends one E2 record. The key has two integer fields, book then order, so "12;3" looks up
    ''' book 12, order 3.
    ''' </summary>
    Private Function _enviarRegistroE2(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim RegistroE2BO As RegistroE2BO = Nothing

        Dim Array As String()

        Try

            Dim bRegistroE2Pasta As New RegistroE2BP(LocalBDados, usuarioVO)
            Dim bRegistroE2 As New RegistroE2BP(ServidorBDados, usuarioVO)


            RegistroE2BO = New RegistroE2BO(bRegistroE2.BDados)

            Array = SincronizacaoBO.DsChave.Split(";")

            ' Split does not check the field count. Any fields after the second are ignored, and
            ' fewer than two raises an exception that ends in False.
            Dim vNuLivro As Integer = CInt(Array(0))
            Dim vNuOrdem As Integer = CInt(Array(1))

            RegistroE2BO = bRegistroE2Pasta._obter(vNuLivro, vNuOrdem)
            If RegistroE2BO IsNot Nothing Then
                RegistroE2BO.IcSincronizando = True
                ' DefinirBDados points the locally read object at the server BP's BDados before
                ' saving.
                RegistroE2BO.DefinirBDados(bRegistroE2.BDados)
                RegistroE2BO._salvar()
            End If
            ' Deletion uses the entry's IdSincronizacao, not the record key, so this removes only
            ' the queue entry being processed.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch Excecao As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela RegistroE2", Excecao.Message, AndamentoProcessamento.InformacaoAdicional, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", Excecao.Message, Excecao)

            ' Same rethrow rule as the other senders. Any exception whose message lacks both
            ' fragments is swallowed after logging.
            If Excecao.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 _
            OrElse Excecao.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw Excecao
            Else
                Return False
            End If
        End Try
    End Function


#End Region

#Region "Envio de Registro E3"

    ''' <summary>
    ''' Sends one E3 record. The key is an integer book followed by a referenced-adjustment text,
    ''' for example "12;ABC".
    ''' </summary>
    Private Function _enviarRegistroE3(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim RegistroE3BO As RegistroE3BO = Nothing

        Dim Array As String()

        Try

            Dim bRegistroE3Pasta As New RegistroE3BP(LocalBDados, usuarioVO)
            Dim bRegistroE3 As New RegistroE3BP(ServidorBDados, usuarioVO)


            RegistroE3BO = New RegistroE3BO(bRegistroE3.BDados)

            Array = SincronizacaoBO.DsChave.Split(";")

            Dim vNuLivro As Integer = CInt(Array(0))
            ' The second field stays a string, so it accepts any text. An adjustment value
            ' containing a semicolon would be cut at that character by the Split above.
            Dim vNuAjusteReferenciado As String = CStr(Array(1))

            RegistroE3BO = bRegistroE3Pasta._obter(vNuLivro, vNuAjusteReferenciado)
            If RegistroE3BO IsNot Nothing Then
                RegistroE3BO.IcSincronizando = True
                RegistroE3BO.DefinirBDados(bRegistroE3.BDados)
                ' If _salvar fails here, the E3 entry is left in the local queue and False is
                ' returned, unless the message matches a connection-loss text.
                RegistroE3BO._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch Excecao As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela RegistroE3", Excecao.Message, AndamentoProcessamento.InformacaoAdicional, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", Excecao.Message, Excecao)

            If Excecao.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 _
            OrElse Excecao.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' Connection-loss messages propagate to the caller, and the queue entry is not
                ' deleted.
                Throw Excecao
            Else
                Return False
            End If
        End Try
    End Function


#End Region

#Region "Envio de RegistroLoteArquivoCNAB240"

    ''' <summary>
    ''' Sends one CNAB240 batch record. The key has four integers: company, branch, bank checking
    ''' account and CNAB batch number, for example "1;2;10;55".
    ''' </summary>
    Private Function _enviarRegistroLoteArquivoCNAB240(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim RegistroLoteArquivoCNAB240BO As RegistroLoteArquivoCNAB240BO = Nothing

        Dim Array As String()

        Try

            Dim bRegistroLoteArquivoCNAB240Pasta As New RegistroLoteArquivoCNAB240BP(LocalBDados, usuarioVO)
            Dim bRegistroLoteArquivoCNAB240 As New RegistroLoteArquivoCNAB240BP(ServidorBDados, usuarioVO)


            RegistroLoteArquivoCNAB240BO = New RegistroLoteArquivoCNAB240BO(bRegistroLoteArquivoCNAB240.BDados)

            Array = SincronizacaoBO.DsChave.Split(";")

            Dim vCempresa As Integer = CInt(Array(0))
            Dim vCfilial As Integer = CInt(Array(1))
            Dim vNuContaCorrenteBancaria As Integer = CInt(Array(2))
            Dim vNuLoteArquivoCNAB As Integer = CInt(Array(3))

            ' The lookup order matches the key layout: company, branch, account, then batch.
            RegistroLoteArquivoCNAB240BO = bRegistroLoteArquivoCNAB240Pasta._obter(vCempresa, vCfilial, vNuContaCorrenteBancaria, vNuLoteArquivoCNAB)
            If RegistroLoteArquivoCNAB240BO IsNot Nothing Then
                RegistroLoteArquivoCNAB240BO.IcSincronizando = True
                RegistroLoteArquivoCNAB240BO.DefinirBDados(bRegistroLoteArquivoCNAB240.BDados)
                RegistroLoteArquivoCNAB240BO._salvar()
            End If
            ' The entry is removed only after the server save, or after finding no local record.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch Excecao As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela RegistroLoteArquivoCNAB240", Excecao.Message, AndamentoProcessamento.InformacaoAdicional, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", Excecao.Message, Excecao)

            If Excecao.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 _
            OrElse Excecao.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' Rethrown messages skip the False result, so the caller sees the original
                ' exception after it was already reported and logged here.
                Throw Excecao
            Else
                Return False
            End If
        End Try
    End Function


#End Region

#Region "Envio de RegraProgramaFidelidade"

    ''' <summary>
    ''' Sends one loyalty-program rule. The key is company then rule code, so "1;8" reads rule 8 of
    ''' company 1 from the local database.
    ''' </summary>
    Private Function _enviarRegraProgramaFidelidade(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim RegraProgramaFidelidadeBO As RegraProgramaFidelidadeBO = Nothing

        Dim Array As String()

        Try

            Dim bRegraProgramaFidelidadePasta As New RegraProgramaFidelidadeBP(LocalBDados, usuarioVO)
            Dim bRegraProgramaFidelidade As New RegraProgramaFidelidadeBP(ServidorBDados, usuarioVO)


            RegraProgramaFidelidadeBO = New RegraProgramaFidelidadeBO(bRegraProgramaFidelidade.BDados)

            Array = SincronizacaoBO.DsChave.Split(";")

            Dim vCempresa As Integer = CInt(Array(0))
            Dim vCregraProgramaFidelidade As Integer = CInt(Array(1))

            RegraProgramaFidelidadeBO = bRegraProgramaFidelidadePasta._obter(vCempresa, vCregraProgramaFidelidade)
            If RegraProgramaFidelidadeBO IsNot Nothing Then
                RegraProgramaFidelidadeBO.IcSincronizando = True
                ' The rule object read locally is saved through the server connection. The local
                ' BP is used only for the read.
                RegraProgramaFidelidadeBO.DefinirBDados(bRegraProgramaFidelidade.BDados)
                RegraProgramaFidelidadeBO._salvar()
            End If
            ' The entry is deleted after a successful save or when no local rule matches.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch Excecao As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela RegraProgramaFidelidade", Excecao.Message, AndamentoProcessamento.InformacaoAdicional, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", Excecao.Message, Excecao)

            If Excecao.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 _
            OrElse Excecao.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw Excecao
            Else
                Return False
            End If
        End Try
    End Function


#End Region

#Region "Envio de RegraProgramaFidelidadeProduto"

    ''' <summary>
    ''' Sends one product link of a loyalty rule. The key is company, rule and company product or
    ''' service code, for example "1;8;300".
    ''' </summary>
    Private Function _enviarRegraProgramaFidelidadeProduto(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim RegraProgramaFidelidadeProdutoBO As RegraProgramaFidelidadeProdutoBO = Nothing

        Dim Array As String()

        Try

            Dim bRegraProgramaFidelidadeProdutoPasta As New RegraProgramaFidelidadeProdutoBP(LocalBDados, usuarioVO)
            Dim bRegraProgramaFidelidadeProduto As New RegraProgramaFidelidadeProdutoBP(ServidorBDados, usuarioVO)


            RegraProgramaFidelidadeProdutoBO = New RegraProgramaFidelidadeProdutoBO(bRegraProgramaFidelidadeProduto.BDados)

            Array = SincronizacaoBO.DsChave.Split(";")

            Dim vCempresa As Integer = CInt(Array(0))
            Dim vCregraProgramaFidelidade As Integer = CInt(Array(1))
            Dim vCprodutoServicoEmpresa As Integer = CInt(Array(2))

            ' All three key parts must match locally. Otherwise nothing is saved, but the entry is
            ' still cleared.
            RegraProgramaFidelidadeProdutoBO = bRegraProgramaFidelidadeProdutoPasta._obter(vCempresa, vCregraProgramaFidelidade, vCprodutoServicoEmpresa)
            If RegraProgramaFidelidadeProdutoBO IsNot Nothing Then
                RegraProgramaFidelidadeProdutoBO.IcSincronizando = True
                RegraProgramaFidelidadeProdutoBO.DefinirBDados(bRegraProgramaFidelidadeProduto.BDados)
                RegraProgramaFidelidadeProdutoBO._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch Excecao As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela RegraProgramaFidelidadeProduto", Excecao.Message, AndamentoProcessamento.InformacaoAdicional, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", Excecao.Message, Excecao)

            If Excecao.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 _
            OrElse Excecao.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' A connection-loss text propagates. Any other failure leaves the entry queued and
                ' returns False.
                Throw Excecao
            Else
                Return False
            End If
        End Try
    End Function


#End Region

#Region "Envio de Relatorio"

    ''' <summary>
    ''' Sends one report definition. The key is company then report code, such as "1;15".
    ''' </summary>
    Private Function _enviarRelatorio(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim RelatorioBO As RelatorioBO = Nothing

        Dim Array As String()

        Try

            Dim bRelatorioPasta As New RelatorioBP(LocalBDados, usuarioVO)
            Dim bRelatorio As New RelatorioBP(ServidorBDados, usuarioVO)


            RelatorioBO = New RelatorioBO(bRelatorio.BDados)

            Array = SincronizacaoBO.DsChave.Split(";")

            Dim vCempresa As Integer = CInt(Array(0))
            Dim vCrelatorio As Integer = CInt(Array(1))

            ' A report found locally is saved to the server as it was read, apart from the
            ' synchronizing flag and the connection.
            RelatorioBO = bRelatorioPasta._obter(vCempresa, vCrelatorio)
            If RelatorioBO IsNot Nothing Then
                RelatorioBO.IcSincronizando = True
                RelatorioBO.DefinirBDados(bRelatorio.BDados)
                RelatorioBO._salvar()
            End If
            ' The entry is cleared here whether or not a local report existed.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch Excecao As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Relatorio", Excecao.Message, AndamentoProcessamento.InformacaoAdicional, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", Excecao.Message, Excecao)

            If Excecao.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 _
            OrElse Excecao.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw Excecao
            Else
                Return False
            End If
        End Try
    End Function


#End Region

#Region "Envio de RelatorioFavorito"

    ''' <summary>
    ''' Sends one favorite-report link. The key is company, report and user, for example "1;15;4"
    ''' for report 15 marked by user 4.
    ''' </summary>
    Private Function _enviarRelatorioFavorito(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim RelatorioFavoritoBO As RelatorioFavoritoBO = Nothing

        Dim Array As String()

        Try

            Dim bRelatorioFavoritoPasta As New RelatorioFavoritoBP(LocalBDados, usuarioVO)
            Dim bRelatorioFavorito As New RelatorioFavoritoBP(ServidorBDados, usuarioVO)


            RelatorioFavoritoBO = New RelatorioFavoritoBO(bRelatorioFavorito.BDados)

            Array = SincronizacaoBO.DsChave.Split(";")

            Dim vCempresa As Integer = CInt(Array(0))
            Dim vCrelatorio As Integer = CInt(Array(1))
            Dim vCusuario As Integer = CInt(Array(2))

            ' The user code comes from the key, not from usuarioVO. The BPs receive usuarioVO only
            ' through their constructors.
            RelatorioFavoritoBO = bRelatorioFavoritoPasta._obter(vCempresa, vCrelatorio, vCusuario)
            If RelatorioFavoritoBO IsNot Nothing Then
                RelatorioFavoritoBO.IcSincronizando = True
                RelatorioFavoritoBO.DefinirBDados(bRelatorioFavorito.BDados)
                RelatorioFavoritoBO._salvar()
            End If
            ' Deletion follows the save, so a failed save keeps the favorite queued for a later
            ' pass.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch Excecao As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela RelatorioFavorito", Excecao.Message, AndamentoProcessamento.InformacaoAdicional, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", Excecao.Message, Excecao)

            If Excecao.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 _
            OrElse Excecao.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw Excecao
            Else
                Return False
            End If
        End Try
    End Function


#End Region

#Region "Envio de ResgateDeCheque"

    ''' <summary>
    ''' Sends one cheque redemption. The key is company then redemption code, for example "1;900".
    ''' </summary>
    Private Function _enviarResgateDeCheque(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ResgateDeChequeBO As ResgateDeChequeBO = Nothing

        Dim Array As String()

        Try

            Dim bResgateDeChequePasta As New ResgateDeChequeBP(LocalBDados, usuarioVO)
            Dim bResgateDeCheque As New ResgateDeChequeBP(ServidorBDados, usuarioVO)


            ResgateDeChequeBO = New ResgateDeChequeBO(bResgateDeCheque.BDados)

            Array = SincronizacaoBO.DsChave.Split(";")

            Dim vCempresa As Integer = CInt(Array(0))
            Dim vCresgateDeCheque As Integer = CInt(Array(1))

            ' The redemption is read locally by the two key parts and, if present, saved through
            ' the server BP's BDados below.
            ResgateDeChequeBO = bResgateDeChequePasta._obter(vCempresa, vCresgateDeCheque)
            If ResgateDeChequeBO IsNot Nothing Then
                ResgateDeChequeBO.IcSincronizando = True
                ResgateDeChequeBO.DefinirBDados(bResgateDeCheque.BDados)
                ResgateDeChequeBO._salvar()
            End If
            ' The entry is cleared only when the read and any save complete without an exception.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch Excecao As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ResgateDeCheque", Excecao.Message, AndamentoProcessamento.InformacaoAdicional, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", Excecao.Message, Excecao)

            If Excecao.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 _
            OrElse Excecao.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' Like every sender here, connection-loss failures propagate after being reported
                ' and logged. All other failures return False.
                Throw Excecao
            Else
                Return False
            End If
        End Try
    End Function


#End Region

#End Region

#End Region

End Class
