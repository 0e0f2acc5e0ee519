' Applies queued deletions to the server database during synchronization, with one private
' function per table. Each function handles a single SincronizacaoBO entry. It opens the table's
' BP on the class's ServidorBDados and usuarioVO, splits DsChave on semicolons into the key parts
' that the table's _obter expects, and deletes the server record if it still exists. It then
' clears the local synchronization entry through _excluirSincronizacaoLocal. Any exception raises
' Andamento in the Erro state, is written to the text log and becomes a False return instead of
' propagating.
Imports BriviLio.Valor.Comum
Imports Newtonsoft.Json.JsonConvert
Imports Newtonsoft.Json
Imports System.ServiceModel
Imports BriviLio.Valor.Comum.ServicoValor
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.BO
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum.BO.Chave
Imports BriviLio.Valor.Comum.BO.Erros

Partial Public Class AtualizacaoBP


    ' FUNÇÃO _excluirBaixaRecebivelCartaoServidor
    ' Excluir o Registro BaixaRecebivelCartao do BD Servidor - Rotina de Sincronização
#Region "Função _excluirBaixaRecebivelCartaoServidor"
    ''' <summary>
    ''' Deletes one BaixaRecebivelCartao record on the server for a queued entry. Returns True only
    ''' when the server step and the local cleanup both finished without an exception. The two
    ''' counters are used only to fill the error event.
    ''' </summary>
    Private Function _excluirBaixaRecebivelCartaoServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim BaixaRecebivelCartaoBP = New BaixaRecebivelCartaoBP(ServidorBDados, usuarioVO)
            Dim BaixaRecebivelCartaoBO = New BaixaRecebivelCartaoBO(BaixaRecebivelCartaoBP.BDados)

            ' DsChave holds the composite key as semicolon-separated text, with the empresa first.
            ' For "1;25" this gives IdEmpresa "1" and IdBaixaRecebivelCartao "25". A key with
            ' fewer than two parts makes index 1 throw, which ends in the Catch and returns False;
            ' any extra parts are ignored.
            Dim ArrayDsChave = SincronizacaoBO.DsChave.Split(";")

            Dim IdEmpresa As String
            Dim IdBaixaRecebivelCartao As String

            IdEmpresa = ArrayDsChave(0)
            IdBaixaRecebivelCartao = ArrayDsChave(1)

            BaixaRecebivelCartaoBO = BaixaRecebivelCartaoBP._obter(IdEmpresa, IdBaixaRecebivelCartao)

            ' When _obter finds nothing, the delete is skipped, but control still falls through to
            ' clear the local entry, so a record already gone from the server does not stay
            ' queued.
            If Not BaixaRecebivelCartaoBO Is Nothing Then

                ' The object returned by _obter is bound to the BP's database handle before use,
                ' so _consultar and _excluir both run on the server connection.
                BaixaRecebivelCartaoBO.DefinirBDados(BaixaRecebivelCartaoBP.BDados)
                BaixaRecebivelCartaoBO._consultar()

                ' The flag is set after _consultar and before _excluir, so it is already in place
                ' when the delete runs.
                BaixaRecebivelCartaoBO.IcSincronizando = True
                BaixaRecebivelCartaoBO._excluir()

            End If

            ' This is reached only if nothing above threw; a failing _excluir leaves the local
            ' sync entry queued.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The error is reported and swallowed here. Andamento carries the processed count, the
            ' table label, the message, the Erro state and the total, and the caller sees only
            ' False.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela BaixaRecebivelCartao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
#End Region


    ' FUNÇÃO _excluirBairroServidor
    ' Excluir o Registro Bairro do BD Servidor - Rotina de Sincronização
#Region "Função _excluirBairroServidor"
    ''' <summary>
    ''' Same sequence for Bairro, whose key has a single part.
    ''' </summary>
    Private Function _excluirBairroServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim BairroBP = New BairroBP(ServidorBDados, usuarioVO)
            Dim BairroBO = New BairroBO(BairroBP.BDados)

            Dim ArrayDsChave = SincronizacaoBO.DsChave.Split(";")

            Dim IdBairro As String

            ' Only the first part is read, so "12" and "12;x" both look up Bairro "12". A DsChave
            ' without a semicolon is used whole as the id.
            IdBairro = ArrayDsChave(0)

            BairroBO = BairroBP._obter(IdBairro)

            If Not BairroBO Is Nothing Then

                BairroBO.DefinirBDados(BairroBP.BDados)
                BairroBO._consultar()

                BairroBO.IcSincronizando = True
                BairroBO._excluir()

            End If

            ' If this call throws, the server row has already been deleted, yet the function still
            ' returns False through the Catch.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The label names the table, so a listener on Andamento can tell which deletion
            ' failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Bairro", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
#End Region


    ' FUNÇÃO _excluirAtividadeEconomicaServidor
    ' Excluir o Registro AtividadeEconomica do BD Servidor - Rotina de Sincronização
#Region "Função _excluirAtividadeEconomicaServidor"
    ''' <summary>
    ''' Deletes a single-key AtividadeEconomica record on the server, then drops its local sync
    ''' entry.
    ''' </summary>
    Private Function _excluirAtividadeEconomicaServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim AtividadeEconomicaBP = New AtividadeEconomicaBP(ServidorBDados, usuarioVO)
            Dim AtividadeEconomicaBO = New AtividadeEconomicaBO(AtividadeEconomicaBP.BDados)

            Dim ArrayDsChave = SincronizacaoBO.DsChave.Split(";")

            Dim IdAtividadeEconomica As String

            ' The key part is used as raw text, with no trimming or conversion, so spaces around
            ' it reach _obter unchanged.
            IdAtividadeEconomica = ArrayDsChave(0)

            AtividadeEconomicaBO = AtividadeEconomicaBP._obter(IdAtividadeEconomica)

            If Not AtividadeEconomicaBO Is Nothing Then

                AtividadeEconomicaBO.DefinirBDados(AtividadeEconomicaBP.BDados)
                ' The record is reloaded through _consultar before the delete, just as for every
                ' other table in this class.
                AtividadeEconomicaBO._consultar()

                AtividadeEconomicaBO.IcSincronizando = True
                AtividadeEconomicaBO._excluir()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela AtividadeEconomica", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
#End Region


    ' FUNÇÃO _excluirArquivoCNAB240Servidor
    ' Excluir o Registro ArquivoCNAB240 do BD Servidor - Rotina de Sincronização
#Region "Função _excluirArquivoCNAB240Servidor"
    ''' <summary>
    ''' Deletes an ArquivoCNAB240 record identified by empresa and file id, in that order.
    ''' </summary>
    Private Function _excluirArquivoCNAB240Servidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim ArquivoCNAB240BP = New ArquivoCNAB240BP(ServidorBDados, usuarioVO)
            Dim ArquivoCNAB240BO = New ArquivoCNAB240BO(ArquivoCNAB240BP.BDados)

            Dim ArrayDsChave = SincronizacaoBO.DsChave.Split(";")

            Dim IdEmpresa As String
            Dim IdArquivoCNAB240 As String

            ' For DsChave "3;104" the lookup is _obter("3", "104"). Swapping the parts in the
            ' stored key would look up a different record or none at all.
            IdEmpresa = ArrayDsChave(0)
            IdArquivoCNAB240 = ArrayDsChave(1)

            ArquivoCNAB240BO = ArquivoCNAB240BP._obter(IdEmpresa, IdArquivoCNAB240)

            If Not ArquivoCNAB240BO Is Nothing Then

                ArquivoCNAB240BO.DefinirBDados(ArquivoCNAB240BP.BDados)
                ArquivoCNAB240BO._consultar()

                ArquivoCNAB240BO.IcSincronizando = True
                ' An exception raised inside _excluir skips the local cleanup below and goes
                ' straight to the Catch.
                ArquivoCNAB240BO._excluir()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ArquivoCNAB240", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
#End Region


    ' FUNÇÃO _excluirApuracaoPISServidor
    ' Excluir o Registro ApuracaoPIS do BD Servidor - Rotina de Sincronização
#Region "Função _excluirApuracaoPISServidor"
    ''' <summary>
    ''' Deletes an ApuracaoPIS record whose key has three parts: empresa, month and year of
    ''' reference.
    ''' </summary>
    Private Function _excluirApuracaoPISServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim ApuracaoPISBP = New ApuracaoPISBP(ServidorBDados, usuarioVO)
            Dim ApuracaoPISBO = New ApuracaoPISBO(ApuracaoPISBP.BDados)

            Dim ArrayDsChave = SincronizacaoBO.DsChave.Split(";")

            Dim IdEmpresa As String
            Dim IdMesReferencia As String
            Dim IdAnoReferencia As String

            ' The three positions map directly to _obter's arguments. For "2;5;" followed by a
            ' year, the values are empresa "2" and month "5", and the third part is the year. A
            ' key with only two parts fails at index 2 and returns False.
            IdEmpresa = ArrayDsChave(0)
            IdMesReferencia = ArrayDsChave(1)
            IdAnoReferencia = ArrayDsChave(2)

            ApuracaoPISBO = ApuracaoPISBP._obter(IdEmpresa, IdMesReferencia, IdAnoReferencia)

            If Not ApuracaoPISBO Is Nothing Then

                ApuracaoPISBO.DefinirBDados(ApuracaoPISBP.BDados)
                ApuracaoPISBO._consultar()

                ApuracaoPISBO.IcSincronizando = True
                ApuracaoPISBO._excluir()

            End If

            ' Clearing happens whether or not the server record existed, so each processed entry
            ' is removed once the step succeeds.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ApuracaoPIS", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
#End Region


    ' FUNÇÃO _excluirApuracaoCofinsServidor
    ' Excluir o Registro ApuracaoCofins do BD Servidor - Rotina de Sincronização
#Region "Função _excluirApuracaoCofinsServidor"
    ''' <summary>
    ''' Uses the same three-part layout as the PIS deletion, but goes through the ApuracaoCofins BP
    ''' and BO.
    ''' </summary>
    Private Function _excluirApuracaoCofinsServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim ApuracaoCofinsBP = New ApuracaoCofinsBP(ServidorBDados, usuarioVO)
            Dim ApuracaoCofinsBO = New ApuracaoCofinsBO(ApuracaoCofinsBP.BDados)

            Dim ArrayDsChave = SincronizacaoBO.DsChave.Split(";")

            Dim IdEmpresa As String
            Dim IdMesReferencia As String
            Dim IdAnoReferencia As String

            IdEmpresa = ArrayDsChave(0)
            IdMesReferencia = ArrayDsChave(1)
            ' The year is always the third part, and these values stay strings all the way into
            ' _obter.
            IdAnoReferencia = ArrayDsChave(2)

            ApuracaoCofinsBO = ApuracaoCofinsBP._obter(IdEmpresa, IdMesReferencia, IdAnoReferencia)

            If Not ApuracaoCofinsBO Is Nothing Then

                ApuracaoCofinsBO.DefinirBDados(ApuracaoCofinsBP.BDados)
                ApuracaoCofinsBO._consultar()

                ApuracaoCofinsBO.IcSincronizando = True
                ApuracaoCofinsBO._excluir()

            End If

            ' The local entry is looked up by IdSincronizacao, not by DsChave, so two entries with
            ' the same key are cleared separately.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ApuracaoCofins", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
#End Region


    ' FUNÇÃO _excluirAndamentoFechamentoDiarioServidor
    ' Excluir o Registro AndamentoFechamentoDiario do BD Servidor - Rotina de Sincronização
#Region "Função _excluirAndamentoFechamentoDiarioServidor"
    ''' <summary>
    ''' Deletes an AndamentoFechamentoDiario record keyed by empresa and its own id.
    ''' </summary>
    Private Function _excluirAndamentoFechamentoDiarioServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim AndamentoFechamentoDiarioBP = New AndamentoFechamentoDiarioBP(ServidorBDados, usuarioVO)
            Dim AndamentoFechamentoDiarioBO = New AndamentoFechamentoDiarioBO(AndamentoFechamentoDiarioBP.BDados)

            Dim ArrayDsChave = SincronizacaoBO.DsChave.Split(";")

            Dim IdEmpresa As String
            Dim IdAndamentoFechamentoDiario As String

            IdEmpresa = ArrayDsChave(0)
            ' Index 1 is read without a length check. A DsChave such as "4" throws here, and the
            ' entry stays queued.
            IdAndamentoFechamentoDiario = ArrayDsChave(1)

            AndamentoFechamentoDiarioBO = AndamentoFechamentoDiarioBP._obter(IdEmpresa, IdAndamentoFechamentoDiario)

            If Not AndamentoFechamentoDiarioBO Is Nothing Then

                AndamentoFechamentoDiarioBO.DefinirBDados(AndamentoFechamentoDiarioBP.BDados)
                AndamentoFechamentoDiarioBO._consultar()

                AndamentoFechamentoDiarioBO.IcSincronizando = True
                ' The delete runs only after the reload and the flag, in the same order used by
                ' every function in this class.
                AndamentoFechamentoDiarioBO._excluir()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela AndamentoFechamentoDiario", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
#End Region


    ' FUNÇÃO _excluirAlmoxarifadoServidor
    ' Excluir o Registro Almoxarifado do BD Servidor - Rotina de Sincronização
#Region "Função _excluirAlmoxarifadoServidor"
    ''' <summary>
    ''' Deletes an Almoxarifado record keyed by empresa and almoxarifado id.
    ''' </summary>
    Private Function _excluirAlmoxarifadoServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim AlmoxarifadoBP = New AlmoxarifadoBP(ServidorBDados, usuarioVO)
            Dim AlmoxarifadoBO = New AlmoxarifadoBO(AlmoxarifadoBP.BDados)

            Dim ArrayDsChave = SincronizacaoBO.DsChave.Split(";")

            Dim IdEmpresa As String
            Dim IdAlmoxarifado As String

            IdEmpresa = ArrayDsChave(0)
            ' For "1;7" the lookup is _obter("1", "7").
            IdAlmoxarifado = ArrayDsChave(1)

            AlmoxarifadoBO = AlmoxarifadoBP._obter(IdEmpresa, IdAlmoxarifado)

            If Not AlmoxarifadoBO Is Nothing Then

                AlmoxarifadoBO.DefinirBDados(AlmoxarifadoBP.BDados)
                AlmoxarifadoBO._consultar()

                AlmoxarifadoBO.IcSincronizando = True
                AlmoxarifadoBO._excluir()

            End If

            ' This runs after a successful delete or a lookup that found nothing, and in both
            ' cases the function then reports True.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Almoxarifado", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
#End Region


    ' FUNÇÃO _excluirAjusteEDIServidor
    ' Excluir o Registro AjusteEDI do BD Servidor - Rotina de Sincronização
#Region "Função _excluirAjusteEDIServidor"
    ''' <summary>
    ''' Deletes an AjusteEDI record keyed by empresa, administradora and the EDI date.
    ''' </summary>
    Private Function _excluirAjusteEDIServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim AjusteEDIBP = New AjusteEDIBP(ServidorBDados, usuarioVO)
            Dim AjusteEDIBO = New AjusteEDIBO(AjusteEDIBP.BDados)

            Dim ArrayDsChave = SincronizacaoBO.DsChave.Split(";")

            Dim IdEmpresa As String
            Dim IdAdministradoraCartao As String
            Dim DtAdministradoraCartaoEDI As String

            IdEmpresa = ArrayDsChave(0)
            IdAdministradoraCartao = ArrayDsChave(1)
            ' The date part is passed to _obter as the text stored in DsChave, with no parsing
            ' here. Because the split is on semicolons, the stored date text cannot itself contain
            ' one.
            DtAdministradoraCartaoEDI = ArrayDsChave(2)

            AjusteEDIBO = AjusteEDIBP._obter(IdEmpresa, IdAdministradoraCartao, DtAdministradoraCartaoEDI)

            If Not AjusteEDIBO Is Nothing Then

                AjusteEDIBO.DefinirBDados(AjusteEDIBP.BDados)
                AjusteEDIBO._consultar()

                AjusteEDIBO.IcSincronizando = True
                AjusteEDIBO._excluir()

            End If

            ' Because this call follows the delete, a failure in _excluir keeps the queued entry
            ' and makes the caller see False.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela AjusteEDI", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
#End Region


    ' FUNÇÃO _excluirAdministradoraTerminalServidor
    ' Excluir o Registro AdministradoraTerminal do BD Servidor - Rotina de Sincronização
#Region "Função _excluirAdministradoraTerminalServidor"
    ''' <summary>
    ''' Deletes an AdministradoraTerminal record keyed by empresa and terminal id.
    ''' </summary>
    Private Function _excluirAdministradoraTerminalServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim AdministradoraTerminalBP = New AdministradoraTerminalBP(ServidorBDados, usuarioVO)
            Dim AdministradoraTerminalBO = New AdministradoraTerminalBO(AdministradoraTerminalBP.BDados)

            Dim ArrayDsChave = SincronizacaoBO.DsChave.Split(";")

            Dim IdEmpresa As String
            Dim IdAdministradoraTerminal As String

            IdEmpresa = ArrayDsChave(0)
            ' For "2;9" the values are IdEmpresa "2" and IdAdministradoraTerminal "9".
            IdAdministradoraTerminal = ArrayDsChave(1)

            AdministradoraTerminalBO = AdministradoraTerminalBP._obter(IdEmpresa, IdAdministradoraTerminal)

            If Not AdministradoraTerminalBO Is Nothing Then

                AdministradoraTerminalBO.DefinirBDados(AdministradoraTerminalBP.BDados)
                AdministradoraTerminalBO._consultar()

                AdministradoraTerminalBO.IcSincronizando = True
                AdministradoraTerminalBO._excluir()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The exception is not rethrown, so the caller must check the Boolean result to notice
            ' the failure.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela AdministradoraTerminal", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
#End Region


    ' FUNÇÃO _excluirAdministradoraFidelidadeServidor
    ' Excluir o Registro AdministradoraFidelidade do BD Servidor - Rotina de Sincronização
#Region "Função _excluirAdministradoraFidelidadeServidor"
    ''' <summary>
    ''' Deletes an AdministradoraFidelidade record identified by one id, with no empresa part.
    ''' </summary>
    Private Function _excluirAdministradoraFidelidadeServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim AdministradoraFidelidadeBP = New AdministradoraFidelidadeBP(ServidorBDados, usuarioVO)
            Dim AdministradoraFidelidadeBO = New AdministradoraFidelidadeBO(AdministradoraFidelidadeBP.BDados)

            Dim ArrayDsChave = SincronizacaoBO.DsChave.Split(";")

            Dim IdAdministradoraFidelidade As String

            ' Only the first part is used, so any later parts in DsChave have no effect on the
            ' lookup.
            IdAdministradoraFidelidade = ArrayDsChave(0)

            AdministradoraFidelidadeBO = AdministradoraFidelidadeBP._obter(IdAdministradoraFidelidade)

            If Not AdministradoraFidelidadeBO Is Nothing Then

                AdministradoraFidelidadeBO.DefinirBDados(AdministradoraFidelidadeBP.BDados)
                AdministradoraFidelidadeBO._consultar()

                AdministradoraFidelidadeBO.IcSincronizando = True
                AdministradoraFidelidadeBO._excluir()

            End If

            ' Clears the local entry even when the server had no such record, keeping the queue
            ' from holding entries for records that are already gone.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela AdministradoraFidelidade", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
#End Region


    ' FUNÇÃO _excluirAdministradoraCartaoEDIServidor
    ' Excluir o Registro AdministradoraCartaoEDI do BD Servidor - Rotina de Sincronização
#Region "Função _excluirAdministradoraCartaoEDIServidor"
    ''' <summary>
    ''' Deletes an AdministradoraCartaoEDI record identified by a single id.
    ''' </summary>
    Private Function _excluirAdministradoraCartaoEDIServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim AdministradoraCartaoEDIBP = New AdministradoraCartaoEDIBP(ServidorBDados, usuarioVO)
            Dim AdministradoraCartaoEDIBO = New AdministradoraCartaoEDIBO(AdministradoraCartaoEDIBP.BDados)

            Dim ArrayDsChave = SincronizacaoBO.DsChave.Split(";")

            Dim IdAdministradoraCartaoEDI As String

            IdAdministradoraCartaoEDI = ArrayDsChave(0)

            ' A key that matches no server record makes _obter return Nothing, and the branch
            ' below is skipped.
            AdministradoraCartaoEDIBO = AdministradoraCartaoEDIBP._obter(IdAdministradoraCartaoEDI)

            If Not AdministradoraCartaoEDIBO Is Nothing Then

                AdministradoraCartaoEDIBO.DefinirBDados(AdministradoraCartaoEDIBP.BDados)
                AdministradoraCartaoEDIBO._consultar()

                AdministradoraCartaoEDIBO.IcSincronizando = True
                AdministradoraCartaoEDIBO._excluir()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The error is also written to the text log below under the "Sincronizacao" category,
            ' together with the exception object.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela AdministradoraCartaoEDI", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
#End Region


    ' FUNÇÃO _excluirAdministradoraCartaoServidor
    ' Excluir o Registro AdministradoraCartao do BD Servidor - Rotina de Sincronização
#Region "Função _excluirAdministradoraCartaoServidor"
    ''' <summary>
    ''' Deletes an AdministradoraCartao record identified by a single id.
    ''' </summary>
    Private Function _excluirAdministradoraCartaoServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim AdministradoraCartaoBP = New AdministradoraCartaoBP(ServidorBDados, usuarioVO)
            Dim AdministradoraCartaoBO = New AdministradoraCartaoBO(AdministradoraCartaoBP.BDados)

            Dim ArrayDsChave = SincronizacaoBO.DsChave.Split(";")

            Dim IdAdministradoraCartao As String

            IdAdministradoraCartao = ArrayDsChave(0)

            ' The id text is the whole DsChave when it has no semicolon. For "15" the lookup is
            ' _obter("15").
            AdministradoraCartaoBO = AdministradoraCartaoBP._obter(IdAdministradoraCartao)

            If Not AdministradoraCartaoBO Is Nothing Then

                AdministradoraCartaoBO.DefinirBDados(AdministradoraCartaoBP.BDados)
                AdministradoraCartaoBO._consultar()

                AdministradoraCartaoBO.IcSincronizando = True
                AdministradoraCartaoBO._excluir()

            End If

            ' The local cleanup runs inside the Try, so an error here is reported with this
            ' table's label as well.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela AdministradoraCartao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
#End Region


    ' FUNÇÃO _excluirAdiantamentoClienteServidor
    ' Excluir o Registro AdiantamentoCliente do BD Servidor - Rotina de Sincronização
#Region "Função _excluirAdiantamentoClienteServidor"
    ''' <summary>
    ''' Deletes an AdiantamentoCliente record keyed by empresa and advance id, then removes its
    ''' local sync entry.
    ''' </summary>
    Private Function _excluirAdiantamentoClienteServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim AdiantamentoClienteBP = New AdiantamentoClienteBP(ServidorBDados, usuarioVO)
            Dim AdiantamentoClienteBO = New AdiantamentoClienteBO(AdiantamentoClienteBP.BDados)

            Dim ArrayDsChave = SincronizacaoBO.DsChave.Split(";")

            Dim IdEmpresa As String
            Dim IdAdiantamentoCliente As String

            IdEmpresa = ArrayDsChave(0)
            ' For "1;300" the values are IdEmpresa "1" and IdAdiantamentoCliente "300". A missing
            ' second part throws and returns False.
            IdAdiantamentoCliente = ArrayDsChave(1)

            AdiantamentoClienteBO = AdiantamentoClienteBP._obter(IdEmpresa, IdAdiantamentoCliente)

            If Not AdiantamentoClienteBO Is Nothing Then

                AdiantamentoClienteBO.DefinirBDados(AdiantamentoClienteBP.BDados)
                AdiantamentoClienteBO._consultar()

                AdiantamentoClienteBO.IcSincronizando = True
                ' The delete runs with IcSincronizando already set to True on the reloaded object.
                AdiantamentoClienteBO._excluir()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' This has the same reporting path as the other functions: the event, then the log,
            ' then False.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela AdiantamentoCliente", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
#End Region

End Class
