' Copies individual records from the server database into the local database, one table per
' method, driven by a synchronization entry. Each method splits the entry's DsChave on semicolons
' into the table's key parts in a fixed order and loads the row through a business object bound to
' ServidorBDados. It then flags the loaded object, rebinds it to LocalBDados, saves it, and
' deletes the entry on the server. Failures raise Andamento with the Erros status and are written
' to the text log. They then either return False or, for two connection-loss messages, are
' rethrown.
Imports System.Data.Common
Imports Boleto.Net
Imports BriviLio.Valor.Comum
Imports DFe.Classes.Flags
Imports DFe.Utils
Imports Newtonsoft.Json
Imports MDFe.Classes

Partial Public Class AtualizacaoBP

#Region "[ RECEBER REGISTRO NO BD LOCAL ]"

    ''' <summary>
    ''' Receives one LogSitefPos row. Returns True once the server entry is deleted, and False for a
    ''' logged failure that is not a connection loss. The parameter QtTotalDeRegistro is used only
    ''' in the error event.
    ''' </summary>
    Private Function _receberLogSitefPos(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim LogSitefPosBO As LogSitefPosBO = Nothing
        Try
            ' Both business objects share usuarioVO; only the server-bound one is used to read the
            ' row.
            Dim SincronizacaoBPServidor As New LogSitefPosBP(Me.ServidorBDados, usuarioVO)
            Dim LogSitefPosBPLocal As New LogSitefPosBP(Me.LocalBDados, usuarioVO)

            LogSitefPosBO = New LogSitefPosBO(Me.LocalBDados)

            ' DsChave is positional, so its parts must be in the same order as the arguments
            ' _obter expects. "5;2020-01-01" gives index 0 = "5" and index 1 = "2020-01-01". Extra
            ' parts are ignored. A key with fewer parts throws IndexOutOfRangeException, which the
            ' Catch logs before returning False.
            Dim ChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";"c)

            Dim IdLogSistema As String = ChavePrimaria(0)
            ' The date part is passed on as text; any conversion is left to _obter.
            Dim DaInclusao As String = ChavePrimaria(1)

            ' Replaces the object built just above with the server result, which can be Nothing
            ' when no row matches the key.
            LogSitefPosBO = SincronizacaoBPServidor._obter(IdLogSistema, DaInclusao)

            ' When the server returns Nothing, nothing is written locally, yet the entry below is
            ' still deleted and True is returned.
            If LogSitefPosBO IsNot Nothing Then
                ' The flag is set on the object before it is saved, so the local save can tell
                ' this row came from synchronization.
                LogSitefPosBO.IcSincronizando = True
                ' The object was read through the server connection. It must be rebound before
                ' _salvar, or the save would target the server database instead of the local one.
                LogSitefPosBO.DefinirBDados(Me.LocalBDados)
                LogSitefPosBO._salvar()
            End If

            ' Runs only after a successful local save. If _obter or _salvar throws, control jumps
            ' to the Catch and the entry stays on the server, so it can be processed again.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch __exception As System.Exception
            ' Reports the failure with the processed-count as position and the exception text as
            ' detail, so a progress listener can show which table failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LogSitefPos", __exception.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            ' Writes the full exception, including its stack trace, to the "Sincronizacao" text
            ' log before any rethrow.
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", __exception.Message, __exception)

            ' VALIDA SE TEM INTERNET
            If __exception.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse __exception.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' Only these two connection-loss messages escape as exceptions. Every other error,
                ' such as a bad key or a save failure, is turned into a False result.
                Throw __exception
            End If

            ' A False result means this one record failed. The synchronization entry was not
            ' deleted, unless the deletion itself was the step that threw.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for LoteArquivoCNAB240, with a three-part key: company, bank account, then batch
    ''' id.
    ''' </summary>
    Private Function _receberLoteArquivoCNAB240(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim LoteArquivoCNAB240BO As LoteArquivoCNAB240BO = Nothing
        Try
            Dim SincronizacaoBPServidor As New LoteArquivoCNAB240BP(Me.ServidorBDados, usuarioVO)
            Dim LoteArquivoCNAB240BPLocal As New LoteArquivoCNAB240BP(Me.LocalBDados, usuarioVO)

            LoteArquivoCNAB240BO = New LoteArquivoCNAB240BO(Me.LocalBDados)

            ' "1;7;33" yields IdEmpresa "1", IdBancoConta "7" and IdLoteArquivoCNAB240 "33". A
            ' two-part key fails at index 2 and ends in the Catch.
            Dim ChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";"c)

            Dim IdEmpresa As String = ChavePrimaria(0)
            Dim IdBancoConta As String = ChavePrimaria(1)
            Dim IdLoteArquivoCNAB240 As String = ChavePrimaria(2)

            ' The three parts go to _obter as strings in key order. A missing row leaves the
            ' variable Nothing.
            LoteArquivoCNAB240BO = SincronizacaoBPServidor._obter(IdEmpresa, IdBancoConta, IdLoteArquivoCNAB240)

            If LoteArquivoCNAB240BO IsNot Nothing Then
                LoteArquivoCNAB240BO.IcSincronizando = True
                ' Rebinding to LocalBDados has to come before _salvar so the row lands in the
                ' local database.
                LoteArquivoCNAB240BO.DefinirBDados(Me.LocalBDados)
                LoteArquivoCNAB240BO._salvar()
            End If

            ' The entry is removed whether or not a row was found. A save failure skips this step.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch __exception As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LoteArquivoCNAB240", __exception.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", __exception.Message, __exception)

            ' VALIDA SE TEM INTERNET
            If __exception.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse __exception.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' Connection loss propagates out of the method instead of producing False.
                Throw __exception
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for ManifestacaoNFe, with a two-part key of company and manifestation id.
    ''' </summary>
    Private Function _receberManifestacaoNFe(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim ManifestacaoNFeBO As ManifestacaoNFeBO = Nothing
        Try
            Dim SincronizacaoBPServidor As New ManifestacaoNFeBP(Me.ServidorBDados, usuarioVO)
            Dim ManifestacaoNFeBPLocal As New ManifestacaoNFeBP(Me.LocalBDados, usuarioVO)

            ManifestacaoNFeBO = New ManifestacaoNFeBO(Me.LocalBDados)

            ' Index 0 is the company and index 1 is the manifestation id. An empty DsChave splits
            ' to a single empty part, so index 1 throws.
            Dim ChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";"c)

            Dim IdEmpresa As String = ChavePrimaria(0)
            Dim IdManifestacaoNFe As String = ChavePrimaria(1)

            ' The lookup runs on the server connection. A row that is not found skips the local
            ' save but still counts as success.
            ManifestacaoNFeBO = SincronizacaoBPServidor._obter(IdEmpresa, IdManifestacaoNFe)

            If ManifestacaoNFeBO IsNot Nothing Then
                ManifestacaoNFeBO.IcSincronizando = True
                ' Without this rebinding, _salvar would act on the database the row was read from.
                ManifestacaoNFeBO.DefinirBDados(Me.LocalBDados)
                ManifestacaoNFeBO._salvar()
            End If

            ' A save exception skips this deletion, so the entry is not lost.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch __exception As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ManifestacaoNFe", __exception.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", __exception.Message, __exception)

            ' VALIDA SE TEM INTERNET
            If __exception.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse __exception.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' The rethrow keeps a dropped connection distinct from a per-record failure.
                Throw __exception
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for MapaResumoECF. At four parts, its key is the longest one in this region.
    ''' </summary>
    Private Function _receberMapaResumoECF(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim MapaResumoECFBO As MapaResumoECFBO = Nothing
        Try
            Dim SincronizacaoBPServidor As New MapaResumoECFBP(Me.ServidorBDados, usuarioVO)
            Dim MapaResumoECFBPLocal As New MapaResumoECFBP(Me.LocalBDados, usuarioVO)

            MapaResumoECFBO = New MapaResumoECFBO(Me.LocalBDados)

            ' Order is cash system, emission date, Z-reduction map number, then cash-system
            ' sequence. "2;2021-03-04;15;1" maps to those four in turn. A fifth part is ignored.
            Dim ChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";"c)

            Dim IdSistemaCaixa As String = ChavePrimaria(0)
            Dim DtEmissao As String = ChavePrimaria(1)
            Dim NuMapaResumoReducaoZ As String = ChavePrimaria(2)
            Dim SqSistemaCaixa As String = ChavePrimaria(3)

            ' All four parts, including the date, reach _obter as text.
            MapaResumoECFBO = SincronizacaoBPServidor._obter(IdSistemaCaixa, DtEmissao, NuMapaResumoReducaoZ, SqSistemaCaixa)

            If MapaResumoECFBO IsNot Nothing Then
                MapaResumoECFBO.IcSincronizando = True
                ' Must precede _salvar, so the copy read from the server is written through the
                ' local connection.
                MapaResumoECFBO.DefinirBDados(Me.LocalBDados)
                MapaResumoECFBO._salvar()
            End If

            ' The entry is deleted only after the save path completed or was skipped because no
            ' row was found.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch __exception As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela MapaResumoECF", __exception.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", __exception.Message, __exception)

            ' VALIDA SE TEM INTERNET
            If __exception.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse __exception.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' Other errors fall through to the False return after being logged.
                Throw __exception
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for MapeamentoIdentificacaoRFIDAutomacao, whose three-part key ends with the tag
    ''' text.
    ''' </summary>
    Private Function _receberMapeamentoIdentificacaoRFIDAutomacao(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim MapeamentoIdentificacaoRFIDAutomacaoBO As MapeamentoIdentificacaoRFIDAutomacaoBO = Nothing
        Try
            Dim SincronizacaoBPServidor As New MapeamentoIdentificacaoRFIDAutomacaoBP(Me.ServidorBDados, usuarioVO)
            Dim MapeamentoIdentificacaoRFIDAutomacaoBPLocal As New MapeamentoIdentificacaoRFIDAutomacaoBP(Me.LocalBDados, usuarioVO)

            MapeamentoIdentificacaoRFIDAutomacaoBO = New MapeamentoIdentificacaoRFIDAutomacaoBO(Me.LocalBDados)

            ' The tag at index 2 is split on ";" like the other parts. A semicolon inside it would
            ' shift it into a fourth part, and only the text before that semicolon would be used.
            Dim ChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";"c)

            Dim IdEmpresa As String = ChavePrimaria(0)
            Dim IdMapeamentoIdentificacaoRFIDAutomacao As String = ChavePrimaria(1)
            Dim DsEtiqueta As String = ChavePrimaria(2)

            ' Key order here is company, mapping id, then tag.
            MapeamentoIdentificacaoRFIDAutomacaoBO = SincronizacaoBPServidor._obter(IdEmpresa, IdMapeamentoIdentificacaoRFIDAutomacao, DsEtiqueta)

            If MapeamentoIdentificacaoRFIDAutomacaoBO IsNot Nothing Then
                MapeamentoIdentificacaoRFIDAutomacaoBO.IcSincronizando = True
                ' Rebinding before saving keeps the write on the local database.
                MapeamentoIdentificacaoRFIDAutomacaoBO.DefinirBDados(Me.LocalBDados)
                MapeamentoIdentificacaoRFIDAutomacaoBO._salvar()
            End If

            ' An absent server row still clears the entry and returns True.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch __exception As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela MapeamentoIdentificacaoRFIDAutomacao", __exception.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", __exception.Message, __exception)

            ' VALIDA SE TEM INTERNET
            If __exception.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse __exception.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' Only the two connection messages are rethrown. Other messages return False.
                Throw __exception
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for MDFe, keyed by company and manifest number.
    ''' </summary>
    Private Function _receberMDFe(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim MDFeBO As MDFeBO = Nothing
        Try
            Dim SincronizacaoBPServidor As New MDFeBP(Me.ServidorBDados, usuarioVO)
            Dim MDFeBPLocal As New MDFeBP(Me.LocalBDados, usuarioVO)

            MDFeBO = New MDFeBO(Me.LocalBDados)

            ' "3;1024" gives IdEmpresa "3" and NuMDFe "1024". A one-part key throws at index 1 and
            ' returns False.
            Dim ChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";"c)

            Dim IdEmpresa As String = ChavePrimaria(0)
            Dim NuMDFe As String = ChavePrimaria(1)

            ' The number is passed as text; a missing manifest leaves MDFeBO Nothing.
            MDFeBO = SincronizacaoBPServidor._obter(IdEmpresa, NuMDFe)

            If MDFeBO IsNot Nothing Then
                MDFeBO.IcSincronizando = True
                ' The object loaded from the server is redirected to the local database before
                ' being saved.
                MDFeBO.DefinirBDados(Me.LocalBDados)
                MDFeBO._salvar()
            End If

            ' This step runs only after the save path, so a failed save keeps the server entry.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch __exception As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela MDFe", __exception.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", __exception.Message, __exception)

            ' VALIDA SE TEM INTERNET
            If __exception.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse __exception.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' A lost connection leaves the method as an exception rather than False.
                Throw __exception
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for MedicaoDeTanque, with a key of nozzle, measurement date and tank sequence.
    ''' </summary>
    Private Function _receberMedicaoDeTanque(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim MedicaoDeTanqueBO As MedicaoDeTanqueBO = Nothing
        Try
            Dim SincronizacaoBPServidor As New MedicaoDeTanqueBP(Me.ServidorBDados, usuarioVO)
            Dim MedicaoDeTanqueBPLocal As New MedicaoDeTanqueBP(Me.LocalBDados, usuarioVO)

            MedicaoDeTanqueBO = New MedicaoDeTanqueBO(Me.LocalBDados)

            ' The order is nozzle id at index 0, date at 1 and tank sequence at 2. Swapping the
            ' order in DsChave would look up a different row or none.
            Dim ChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";"c)

            Dim IdBico As String = ChavePrimaria(0)
            Dim DtMedicao As String = ChavePrimaria(1)
            Dim SqTanque As String = ChavePrimaria(2)

            ' The date is forwarded as text. Not finding a row is treated as success.
            MedicaoDeTanqueBO = SincronizacaoBPServidor._obter(IdBico, DtMedicao, SqTanque)

            If MedicaoDeTanqueBO IsNot Nothing Then
                MedicaoDeTanqueBO.IcSincronizando = True
                ' Must be set before _salvar to write locally.
                MedicaoDeTanqueBO.DefinirBDados(Me.LocalBDados)
                MedicaoDeTanqueBO._salvar()
            End If

            ' Skipped when an earlier step throws, leaving the entry for another run.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch __exception As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela MedicaoDeTanque", __exception.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", __exception.Message, __exception)

            ' VALIDA SE TEM INTERNET
            If __exception.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse __exception.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' Connection-loss messages propagate. Everything else returns False after logging.
                Throw __exception
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for MedidaTanque, with a two-part key of measure id and measure sequence.
    ''' </summary>
    Private Function _receberMedidaTanque(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim MedidaTanqueBO As MedidaTanqueBO = Nothing
        Try
            Dim SincronizacaoBPServidor As New MedidaTanqueBP(Me.ServidorBDados, usuarioVO)
            Dim MedidaTanqueBPLocal As New MedidaTanqueBP(Me.LocalBDados, usuarioVO)

            MedidaTanqueBO = New MedidaTanqueBO(Me.LocalBDados)

            ' "4;2" gives IdMedidaTanque "4" and SqMedida "2".
            Dim ChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";"c)

            Dim IdMedidaTanque As String = ChavePrimaria(0)
            Dim SqMedida As String = ChavePrimaria(1)

            ' The server lookup may return Nothing, in which case no local write happens.
            MedidaTanqueBO = SincronizacaoBPServidor._obter(IdMedidaTanque, SqMedida)

            If MedidaTanqueBO IsNot Nothing Then
                MedidaTanqueBO.IcSincronizando = True
                ' Rebinding directs the following save to the local database.
                MedidaTanqueBO.DefinirBDados(Me.LocalBDados)
                MedidaTanqueBO._salvar()
            End If

            ' The entry is removed after the save, or after a lookup that found nothing.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch __exception As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela MedidaTanque", __exception.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", __exception.Message, __exception)

            ' VALIDA SE TEM INTERNET
            If __exception.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse __exception.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' Only these connection failures escape the method.
                Throw __exception
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for MedidorDeTanque, with a two-part key of meter id and meter sequence.
    ''' </summary>
    Private Function _receberMedidorDeTanque(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim MedidorDeTanqueBO As MedidorDeTanqueBO = Nothing
        Try
            Dim SincronizacaoBPServidor As New MedidorDeTanqueBP(Me.ServidorBDados, usuarioVO)
            Dim MedidorDeTanqueBPLocal As New MedidorDeTanqueBP(Me.LocalBDados, usuarioVO)

            MedidorDeTanqueBO = New MedidorDeTanqueBO(Me.LocalBDados)

            ' Index 0 is the meter id and index 1 is the sequence. A missing part throws and is
            ' logged.
            Dim ChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";"c)

            Dim IdMedidorTanque As String = ChavePrimaria(0)
            Dim SqMedidor As String = ChavePrimaria(1)

            ' Keys go to _obter as strings in this order.
            MedidorDeTanqueBO = SincronizacaoBPServidor._obter(IdMedidorTanque, SqMedidor)

            If MedidorDeTanqueBO IsNot Nothing Then
                MedidorDeTanqueBO.IcSincronizando = True
                ' Must come before _salvar so the local database receives the row.
                MedidorDeTanqueBO.DefinirBDados(Me.LocalBDados)
                MedidorDeTanqueBO._salvar()
            End If

            ' Reached only when the save path did not throw.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch __exception As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela MedidorDeTanque", __exception.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", __exception.Message, __exception)

            ' VALIDA SE TEM INTERNET
            If __exception.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse __exception.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' A lost connection is rethrown instead of being reported as one failed record.
                Throw __exception
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for MenuTWC, whose key gives the parent menu before the menu itself.
    ''' </summary>
    Private Function _receberMenuTWC(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim MenuTWCBO As MenuTWCBO = Nothing
        Try
            Dim SincronizacaoBPServidor As New MenuTWCBP(Me.ServidorBDados, usuarioVO)
            Dim MenuTWCBPLocal As New MenuTWCBP(Me.LocalBDados, usuarioVO)

            MenuTWCBO = New MenuTWCBO(Me.LocalBDados)

            ' "0;12" gives IdMenuPai "0" and IdMenu "12". Reversing the parts would look up a
            ' different menu entry.
            Dim ChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";"c)

            Dim IdMenuPai As String = ChavePrimaria(0)
            Dim IdMenu As String = ChavePrimaria(1)

            ' An absent menu row leaves the variable Nothing and skips the save.
            MenuTWCBO = SincronizacaoBPServidor._obter(IdMenuPai, IdMenu)

            If MenuTWCBO IsNot Nothing Then
                MenuTWCBO.IcSincronizando = True
                ' Redirects the save to the local database.
                MenuTWCBO.DefinirBDados(Me.LocalBDados)
                MenuTWCBO._salvar()
            End If

            ' The entry is deleted even when the server had no matching menu.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch __exception As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela MenuTWC", __exception.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", __exception.Message, __exception)

            ' VALIDA SE TEM INTERNET
            If __exception.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse __exception.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' Connection loss leaves the method as an exception.
                Throw __exception
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for MFDAliquotas, keyed by the cash system alone.
    ''' </summary>
    Private Function _receberMFDAliquotas(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim MFDAliquotasBO As MFDAliquotasBO = Nothing
        Try
            Dim SincronizacaoBPServidor As New MFDAliquotasBP(Me.ServidorBDados, usuarioVO)
            Dim MFDAliquotasBPLocal As New MFDAliquotasBP(Me.LocalBDados, usuarioVO)

            MFDAliquotasBO = New MFDAliquotasBO(Me.LocalBDados)

            ' Only index 0 is read, so any further parts are ignored. An empty DsChave yields an
            ' empty id rather than an error.
            Dim ChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";"c)

            Dim IdSistemaCaixa As String = ChavePrimaria(0)

            ' A lookup that finds nothing skips the local save.
            MFDAliquotasBO = SincronizacaoBPServidor._obter(IdSistemaCaixa)

            If MFDAliquotasBO IsNot Nothing Then
                MFDAliquotasBO.IcSincronizando = True
                ' Rebinding before _salvar keeps the write local.
                MFDAliquotasBO.DefinirBDados(Me.LocalBDados)
                MFDAliquotasBO._salvar()
            End If

            ' Runs only after the save path completes.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch __exception As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela MFDAliquotas", __exception.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", __exception.Message, __exception)

            ' VALIDA SE TEM INTERNET
            If __exception.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse __exception.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' Other failures return False once logged.
                Throw __exception
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for MFDContribuintesPorLeitMF, keyed by a single CPF/CNPJ number.
    ''' </summary>
    Private Function _receberMFDContribuintesPorLeitMF(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim MFDContribuintesPorLeitMFBO As MFDContribuintesPorLeitMFBO = Nothing
        Try
            Dim SincronizacaoBPServidor As New MFDContribuintesPorLeitMFBP(Me.ServidorBDados, usuarioVO)
            Dim MFDContribuintesPorLeitMFBPLocal As New MFDContribuintesPorLeitMFBP(Me.LocalBDados, usuarioVO)

            MFDContribuintesPorLeitMFBO = New MFDContribuintesPorLeitMFBO(Me.LocalBDados)

            ' Only the first part is used, so "12345678000190;x" still looks up "12345678000190".
            Dim ChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";"c)

            Dim NuCpfCnpj As String = ChavePrimaria(0)

            ' The number is passed as text to the server lookup.
            MFDContribuintesPorLeitMFBO = SincronizacaoBPServidor._obter(NuCpfCnpj)

            If MFDContribuintesPorLeitMFBO IsNot Nothing Then
                MFDContribuintesPorLeitMFBO.IcSincronizando = True
                ' The row read from the server is saved through the local connection.
                MFDContribuintesPorLeitMFBO.DefinirBDados(Me.LocalBDados)
                MFDContribuintesPorLeitMFBO._salvar()
            End If

            ' The server entry is cleared after the save, or when no row was found.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch __exception As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela MFDContribuintesPorLeitMF", __exception.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erros, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", __exception.Message, __exception)

            ' VALIDA SE TEM INTERNET
            If __exception.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse __exception.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' Like every method here, only the two connection-loss messages are rethrown.
                Throw __exception
            End If

            Return False
        End Try
    End Function

#End Region

End Class
