' Removes records from the server database whose deletion was recorded locally as synchronization
' entries, with one private function per table. Each function splits the entry's DsChave on
' semicolons into that table's key fields and asks a BP bound to ServidorBDados for the matching
' BO. If a BO comes back, the function rebinds it to the BP's BDados, reloads it with _consultar,
' sets IcSincronizando and calls _excluir. Whether or not the server row existed, the local entry
' is then removed through _excluirSincronizacaoLocal. Any exception becomes an Andamento error
' event plus a text log entry, and the function returns False instead of throwing.
Imports System.Transactions
Imports System.Windows.Forms
Imports System.Math
Imports System.Web
Imports System.Web.Mail
Imports System.Security
Imports System.Security.Cryptography
Imports BriviLio.Valor.Comum
Imports System.Runtime.Caching
Imports BriviLio.ValorNFe
Imports BriviLio.ValorCTe
Imports BriviLio.Valor.ECD
Imports BriviLio.Valor.EFD_Contribuicoes
Imports BriviLio.Valor.EFD
Imports BriviLio.Valor.SAT
Imports BriviLio.Valor.Frota
Imports DFe.Utils
Imports DFe.Classes
Imports BriviLio.Valor.CTe
Imports BriviLio.Valor.DFe
Imports BriviLio.Valor.OFX
Imports Boleto.Net
Imports FirebirdSql.Data.FirebirdClient
Imports Npgsql
Imports System.Net.Mail
Partial Public Class AtualizacaoBP

#Region "Exclusao Precos Produto"
    ''' <summary>
    ''' Deletes the server copy of a PrecoProduto row. DsChave holds IdEmpresa then IdPrecoProduto,
    ''' so "1;25" splits into {"1","25"} and _obter("1","25") is called. Returns True when the
    ''' server row was deleted or was already absent, and False when any step threw. The two
    ''' counters are read only when reporting an error, and since they are passed by value the
    ''' caller's copies never change.
    ''' </summary>
    Private Function _excluirPrecoProdutoServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try
            Dim ArrayChave() As String = Nothing
            Dim IdEmpresa As String = Nothing
            Dim IdPrecoProduto As String = Nothing

            ' Both the BP and the BO are built on Me.ServidorBDados, so the lookup and the
            ' deletion act on the server database and not on the local one that holds the
            ' synchronization entries.
            Dim PrecoProdutoServidorBP As New PrecoProdutoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim PrecoProdutoServidorBO As New PrecoProdutoBO(PrecoProdutoServidorBP.BDados)

            ' Fields beyond the ones read are ignored, so "1;25;7" behaves like "1;25". A key with
            ' too few fields, such as "1", makes ArrayChave(1) throw IndexOutOfRangeException,
            ' which lands in the Catch. A DsChave of Nothing fails the same way, at Split.
            ArrayChave = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = ArrayChave(0)
            IdPrecoProduto = ArrayChave(1)

            ' The BO created two lines above is replaced here by whatever _obter returns, which
            ' may be Nothing.
            PrecoProdutoServidorBO = PrecoProdutoServidorBP._obter(IdEmpresa, IdPrecoProduto)

            ' Nothing means the server has no such row. No deletion happens, but the flow still
            ' reaches the local cleanup below, so an already-missing row counts as success.
            If Not PrecoProdutoServidorBO Is Nothing Then
                ' The returned BO is rebound to this BP's BDados before use, so _consultar and
                ' _excluir run on the same server connection that the lookup used.
                PrecoProdutoServidorBO.DefinirBDados(PrecoProdutoServidorBP.BDados)

                PrecoProdutoServidorBO._consultar()
                ' The flag is set after _consultar and before _excluir. Moving it after _excluir
                ' would let the deletion run without it.
                PrecoProdutoServidorBO.IcSincronizando = True
                PrecoProdutoServidorBO._excluir()
            End If

            ' This line is reached only when nothing above threw. Because the local entry is
            ' removed after the server deletion, a failed deletion leaves the entry in place.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The two counters let the listener place the failure within the batch, and the text
            ' names the table so the event shows which kind of record failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela PrecoProduto", ex.Message, Enumerador.AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The exception is consumed here and never reaches the caller; False is the only sign
            ' that this entry failed.
            Return False
        End Try

    End Function
#End Region

#Region "Exclusao Ponto de Venda"
    ''' <summary>
    ''' Same flow for PonVen, keyed by IdEmpresa then IdPonVen. With DsChave "2;4", the server
    ''' record for IdEmpresa "2" and IdPonVen "4" is looked up and deleted if found.
    ''' </summary>
    Private Function _excluirPonVenServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrayChave() As String = Nothing
            Dim IdEmpresa As String = Nothing
            Dim IdPonVen As String = Nothing

            Dim PonVenServidorBP As New PonVenBP(Me.ServidorBDados, Me.usuarioVO)
            Dim PonVenServidorBO As New PonVenBO(PonVenServidorBP.BDados)

            ' Split keeps empty fields: ";4" gives {"","4"}, so IdEmpresa becomes an empty string
            ' and is passed to _obter unchanged. No field is trimmed or validated here.
            ArrayChave = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = ArrayChave(0)
            IdPonVen = ArrayChave(1)

            PonVenServidorBO = PonVenServidorBP._obter(IdEmpresa, IdPonVen)

            If Not PonVenServidorBO Is Nothing Then
                PonVenServidorBO.DefinirBDados(PonVenServidorBP.BDados)

                PonVenServidorBO._consultar()
                ' The deletion is marked as synchronization-driven only on this server-side
                ' instance; nothing is set on the incoming SincronizacaoBO.
                PonVenServidorBO.IcSincronizando = True
                PonVenServidorBO._excluir()
            End If

            ' If _excluirSincronizacaoLocal itself throws, the server deletion above has already
            ' happened, but the function still reports False through the Catch.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The table name in this message is the only thing that tells apart failures from the
            ' different functions in this file, since they all share one event.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela PonVen", ex.Message, Enumerador.AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function
#End Region

#Region "Exclusao Ponto de Funcionário"
    ''' <summary>
    ''' Unlike most keys here, this one starts with the person. DsChave is
    ''' IdPessoa;IdEmpresa;DtPonto, and the three parts go to _obter in that order. Swapping the
    ''' first two would look up a different record or none.
    ''' </summary>
    Private Function _excluirPontoFuncionarioServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrayChave() As String = Nothing
            Dim IdPessoa As String = Nothing
            Dim IdEmpresa As String = Nothing
            ' DtPonto stays a string exactly as it appears in the key. No date parsing happens
            ' here, so its format is whatever _obter accepts.
            Dim DtPonto As String = Nothing

            Dim PontoFuncionarioServidorBP As New PontoFuncionarioBP(Me.ServidorBDados, Me.usuarioVO)
            Dim PontoFuncionarioServidorBO As New PontoFuncionarioBO(PontoFuncionarioServidorBP.BDados)

            ArrayChave = SincronizacaoBO.DsChave.Split(";")
            IdPessoa = ArrayChave(0)
            IdEmpresa = ArrayChave(1)
            ' With only two fields, such as "10;1", this index is out of range and the Catch
            ' reports the failure. The first two assignments have run by then, but nothing on the
            ' server has been touched.
            DtPonto = ArrayChave(2)

            PontoFuncionarioServidorBO = PontoFuncionarioServidorBP._obter(IdPessoa, IdEmpresa, DtPonto)

            If Not PontoFuncionarioServidorBO Is Nothing Then
                PontoFuncionarioServidorBO.DefinirBDados(PontoFuncionarioServidorBP.BDados)

                PontoFuncionarioServidorBO._consultar()
                PontoFuncionarioServidorBO.IcSincronizando = True
                ' The deletion runs on the record that _consultar just reloaded, not on the object
                ' as _obter first returned it.
                PontoFuncionarioServidorBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Raising the event before writing the log means an exception thrown by an Andamento
            ' handler leaves this Catch before logging and reaches the caller.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela PontoFuncionario", ex.Message, Enumerador.AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function
#End Region

#Region "Exclusao Pessoa Integração"
    ''' <summary>
    ''' PessoaIntegracao uses a single-field key. Because only ArrayChave(0) is read, an empty
    ''' DsChave still splits into one empty element, and _obter receives an empty string instead of
    ''' failing on the index.
    ''' </summary>
    Private Function _excluirPessoaIntegracaoServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrayChave() As String = Nothing
            Dim IdPessoaIntegracao As String = Nothing

            Dim PessoaIntegracaoServidorBP As New PessoaIntegracaoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim PessoaIntegracaoServidorBO As New PessoaIntegracaoBO(PessoaIntegracaoServidorBP.BDados)

            ArrayChave = SincronizacaoBO.DsChave.Split(";")
            IdPessoaIntegracao = ArrayChave(0)

            PessoaIntegracaoServidorBO = PessoaIntegracaoServidorBP._obter(IdPessoaIntegracao)

            If Not PessoaIntegracaoServidorBO Is Nothing Then
                PessoaIntegracaoServidorBO.DefinirBDados(PessoaIntegracaoServidorBP.BDados)

                PessoaIntegracaoServidorBO._consultar()
                PessoaIntegracaoServidorBO.IcSincronizando = True
                PessoaIntegracaoServidorBO._excluir()
            End If

            ' The local entry is removed by IdSincronizacao, not by the parsed key, so it is the
            ' exact entry passed in that disappears.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela PessoaIntegracao", ex.Message, Enumerador.AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function
#End Region

#Region "Exclusao Pessoa"
    ''' <summary>
    ''' This is also a single-field key: DsChave is IdPessoa alone, so "37" yields _obter("37").
    ''' Extra fields after the first are ignored.
    ''' </summary>
    Private Function _excluirPessoaServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrayChave() As String = Nothing
            Dim IdPessoa As String = Nothing

            Dim PessoaServidorBP As New PessoaBP(Me.ServidorBDados, Me.usuarioVO)
            Dim PessoaServidorBO As New PessoaBO(PessoaServidorBP.BDados)

            ArrayChave = SincronizacaoBO.DsChave.Split(";")
            IdPessoa = ArrayChave(0)

            PessoaServidorBO = PessoaServidorBP._obter(IdPessoa)

            If Not PessoaServidorBO Is Nothing Then
                PessoaServidorBO.DefinirBDados(PessoaServidorBP.BDados)

                ' _consultar runs on the instance _obter returned, after DefinirBDados. The
                ' deletion follows only once the record has been loaded this way.
                PessoaServidorBO._consultar()
                PessoaServidorBO.IcSincronizando = True
                PessoaServidorBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' A False return from here leaves the local entry untouched, because
            ' _excluirSincronizacaoLocal above was skipped.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Pessoa", ex.Message, Enumerador.AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function
#End Region

#Region "Exclusao Perda Comunicação Bico"
    ''' <summary>
    ''' Three-part key IdEmpresa;IdPonVen;IdBico. For "1;2;5", the server row for IdBico "5" under
    ''' IdPonVen "2" and IdEmpresa "1" is removed when found.
    ''' </summary>
    Private Function _excluirPerdaComunicacaoBicoServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrayChave() As String = Nothing
            Dim IdEmpresa As String = Nothing
            Dim IdPonVen As String = Nothing
            Dim IdBico As String = Nothing

            Dim PerdaComunicacaoBicoServidorBP As New PerdaComunicacaoBicoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim PerdaComunicacaoBicoServidorBO As New PerdaComunicacaoBicoBO(PerdaComunicacaoBicoServidorBP.BDados)

            ArrayChave = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = ArrayChave(0)
            IdPonVen = ArrayChave(1)
            IdBico = ArrayChave(2)

            ' All three strings are needed to identify the row; a key with only the first two
            ' fields throws at ArrayChave(2) before this call.
            PerdaComunicacaoBicoServidorBO = PerdaComunicacaoBicoServidorBP._obter(IdEmpresa, IdPonVen, IdBico)

            If Not PerdaComunicacaoBicoServidorBO Is Nothing Then
                PerdaComunicacaoBicoServidorBO.DefinirBDados(PerdaComunicacaoBicoServidorBP.BDados)

                PerdaComunicacaoBicoServidorBO._consultar()
                PerdaComunicacaoBicoServidorBO.IcSincronizando = True
                PerdaComunicacaoBicoServidorBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela PerdaComunicacaoBico", ex.Message, Enumerador.AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function
#End Region

#Region "Exclusao Percurso MDFe"
    ''' <summary>
    ''' The key is IdEmpresa;IdTpDoc;IdNumeroDoc. All three are passed to _obter as raw strings, and
    ''' no conversion to numbers happens here.
    ''' </summary>
    Private Function _excluirPercursoMDFeServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrayChave() As String = Nothing
            Dim IdEmpresa As String = Nothing
            Dim IdTpDoc As String = Nothing
            Dim IdNumeroDoc As String = Nothing

            Dim PercursoMDFeServidorBP As New PercursoMDFeBP(Me.ServidorBDados, Me.usuarioVO)
            Dim PercursoMDFeServidorBO As New PercursoMDFeBO(PercursoMDFeServidorBP.BDados)

            ArrayChave = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = ArrayChave(0)
            IdTpDoc = ArrayChave(1)
            IdNumeroDoc = ArrayChave(2)

            PercursoMDFeServidorBO = PercursoMDFeServidorBP._obter(IdEmpresa, IdTpDoc, IdNumeroDoc)

            If Not PercursoMDFeServidorBO Is Nothing Then
                PercursoMDFeServidorBO.DefinirBDados(PercursoMDFeServidorBP.BDados)

                PercursoMDFeServidorBO._consultar()
                PercursoMDFeServidorBO.IcSincronizando = True
                PercursoMDFeServidorBO._excluir()
            End If

            ' Cleanup here does not depend on whether the If above found a row, so a percurso
            ' already gone from the server still clears its pending entry.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela PercursoMDFe", ex.Message, Enumerador.AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function
#End Region

#Region "Exclusao Parcela Fechamento Cartão Bandeira"
    ''' <summary>
    ''' This is the widest key in the file, with four fields:
    ''' IdEmpresa;IdFechamentoCartao;IdOperadoraCartao;IdBandeiraOperadora. For "1;8;3;2", indexes 0
    ''' to 3 map in that order. A key with three fields throws at ArrayChave(3), and the function
    ''' returns False.
    ''' </summary>
    Private Function _excluirParcelaFechamentoCartaoBandeiraServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrayChave() As String = Nothing
            Dim IdEmpresa As String = Nothing
            Dim IdFechamentoCartao As String = Nothing
            Dim IdOperadoraCartao As String = Nothing
            Dim IdBandeiraOperadora As String = Nothing

            Dim ParcelaFechamentoCartaoBandeiraServidorBP As New ParcelaFechamentoCartaoBandeiraBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ParcelaFechamentoCartaoBandeiraServidorBO As New ParcelaFechamentoCartaoBandeiraBO(ParcelaFechamentoCartaoBandeiraServidorBP.BDados)

            ArrayChave = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = ArrayChave(0)
            IdFechamentoCartao = ArrayChave(1)
            IdOperadoraCartao = ArrayChave(2)
            IdBandeiraOperadora = ArrayChave(3)

            ' The argument order matches the field order in DsChave, so the key must be written in
            ' exactly this sequence for the lookup to hit the right row.
            ParcelaFechamentoCartaoBandeiraServidorBO = ParcelaFechamentoCartaoBandeiraServidorBP._obter(IdEmpresa, IdFechamentoCartao, IdOperadoraCartao, IdBandeiraOperadora)

            If Not ParcelaFechamentoCartaoBandeiraServidorBO Is Nothing Then
                ParcelaFechamentoCartaoBandeiraServidorBO.DefinirBDados(ParcelaFechamentoCartaoBandeiraServidorBP.BDados)

                ParcelaFechamentoCartaoBandeiraServidorBO._consultar()
                ParcelaFechamentoCartaoBandeiraServidorBO.IcSincronizando = True
                ParcelaFechamentoCartaoBandeiraServidorBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ParcelaFechamentoCartaoBandeira", ex.Message, Enumerador.AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function
#End Region

#Region "Exclusao Paramêtro Terminal TEF"
    ''' <summary>
    ''' Keyed only by IdTerminalTEF, the first field of DsChave. "T1" and "T1;x" both look up
    ''' IdTerminalTEF "T1".
    ''' </summary>
    Private Function _excluirParametroTerminalTEFServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrayChave() As String = Nothing
            Dim IdTerminalTEF As String = Nothing

            Dim ParametroTerminalTEFServidorBP As New ParametroTerminalTEFBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ParametroTerminalTEFServidorBO As New ParametroTerminalTEFBO(ParametroTerminalTEFServidorBP.BDados)

            ArrayChave = SincronizacaoBO.DsChave.Split(";")
            IdTerminalTEF = ArrayChave(0)

            ParametroTerminalTEFServidorBO = ParametroTerminalTEFServidorBP._obter(IdTerminalTEF)

            If Not ParametroTerminalTEFServidorBO Is Nothing Then
                ParametroTerminalTEFServidorBO.DefinirBDados(ParametroTerminalTEFServidorBP.BDados)

                ParametroTerminalTEFServidorBO._consultar()
                ParametroTerminalTEFServidorBO.IcSincronizando = True
                ParametroTerminalTEFServidorBO._excluir()
            End If

            ' Like every function here, success is reported even when no server row matched, as
            ' long as the local entry could be removed.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ParametroTerminalTEF", ex.Message, Enumerador.AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function
#End Region

#Region "Exclusao Parametro Sped Pis CofinsCfop"
    ''' <summary>
    ''' The key is IdEmpresa;IdCfop. Both are needed, so a key holding only IdEmpresa fails at
    ''' ArrayChave(1) and is reported as an error instead of deleting anything.
    ''' </summary>
    Private Function _excluirParametroSpedPisCofinsCfopServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrayChave() As String = Nothing
            Dim IdEmpresa As String = Nothing
            Dim IdCfop As String = Nothing

            Dim ParametroSpedPisCofinsCfopServidorBP As New ParametroSpedPisCofinsCfopBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ParametroSpedPisCofinsCfopServidorBO As New ParametroSpedPisCofinsCfopBO(ParametroSpedPisCofinsCfopServidorBP.BDados)

            ArrayChave = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = ArrayChave(0)
            IdCfop = ArrayChave(1)

            ParametroSpedPisCofinsCfopServidorBO = ParametroSpedPisCofinsCfopServidorBP._obter(IdEmpresa, IdCfop)

            If Not ParametroSpedPisCofinsCfopServidorBO Is Nothing Then
                ParametroSpedPisCofinsCfopServidorBO.DefinirBDados(ParametroSpedPisCofinsCfopServidorBP.BDados)

                ParametroSpedPisCofinsCfopServidorBO._consultar()
                ParametroSpedPisCofinsCfopServidorBO.IcSincronizando = True
                ParametroSpedPisCofinsCfopServidorBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The log entry is tagged "Sincronizacao" in every function, so the table name in this
            ' event text is what separates this failure in the log.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ParametroSpedPisCofinsCfop", ex.Message, Enumerador.AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function
#End Region

#Region "Exclusao Paramêtro Sped Pis Cofins"
    ''' <summary>
    ''' Keyed by IdEmpresa alone. Any text after the first semicolon in DsChave has no effect on
    ''' which row is deleted.
    ''' </summary>
    Private Function _excluirParametroSpedPisCofinsServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrayChave() As String = Nothing
            Dim IdEmpresa As String = Nothing

            Dim ParametroSpedPisCofinsServidorBP As New ParametroSpedPisCofinsBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ParametroSpedPisCofinsServidorBO As New ParametroSpedPisCofinsBO(ParametroSpedPisCofinsServidorBP.BDados)

            ArrayChave = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = ArrayChave(0)

            ParametroSpedPisCofinsServidorBO = ParametroSpedPisCofinsServidorBP._obter(IdEmpresa)

            If Not ParametroSpedPisCofinsServidorBO Is Nothing Then
                ParametroSpedPisCofinsServidorBO.DefinirBDados(ParametroSpedPisCofinsServidorBP.BDados)

                ParametroSpedPisCofinsServidorBO._consultar()
                ParametroSpedPisCofinsServidorBO.IcSincronizando = True
                ParametroSpedPisCofinsServidorBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ParametroSpedPisCofins", ex.Message, Enumerador.AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function
#End Region

#Region "Exclusao Parametro Recebimento TEF"
    ''' <summary>
    ''' The key is IdTerminalTef;DtInicial;DtFINAL. Both period bounds go to _obter as the raw
    ''' strings from the key, so they must match the stored values in whatever form _obter compares
    ''' them.
    ''' </summary>
    Private Function _excluirParametroRecebimentoTEFServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrayChave() As String = Nothing
            Dim IdTerminalTef As String = Nothing
            Dim DtInicial As String = Nothing
            Dim DtFINAL As String = Nothing

            Dim ParametroRecebimentoTEFServidorBP As New ParametroRecebimentoTEFBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ParametroRecebimentoTEFServidorBO As New ParametroRecebimentoTEFBO(ParametroRecebimentoTEFServidorBP.BDados)

            ArrayChave = SincronizacaoBO.DsChave.Split(";")
            IdTerminalTef = ArrayChave(0)
            DtInicial = ArrayChave(1)
            DtFINAL = ArrayChave(2)

            ' A record with the same terminal but different bounds is not matched; all three parts
            ' together select the row to delete.
            ParametroRecebimentoTEFServidorBO = ParametroRecebimentoTEFServidorBP._obter(IdTerminalTef, DtInicial, DtFINAL)

            If Not ParametroRecebimentoTEFServidorBO Is Nothing Then
                ParametroRecebimentoTEFServidorBO.DefinirBDados(ParametroRecebimentoTEFServidorBP.BDados)

                ParametroRecebimentoTEFServidorBO._consultar()
                ParametroRecebimentoTEFServidorBO.IcSincronizando = True
                ParametroRecebimentoTEFServidorBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ParametroRecebimentoTEF", ex.Message, Enumerador.AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function
#End Region

#Region "Exclusao Paramêtro Programa Fidelidade Administradora"
    ''' <summary>
    ''' The key is IdProgramaFidelidade then IdPessoa. For "3;120", _obter("3","120") looks up the
    ''' server row for that IdProgramaFidelidade and IdPessoa.
    ''' </summary>
    Private Function _excluirParametroProgramaFidelidadeAdministradoraServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrayChave() As String = Nothing
            Dim IdProgramaFidelidade As String = Nothing
            Dim IdPessoa As String = Nothing

            Dim ParametroProgramaFidelidadeAdministradoraServidorBP As New ParametroProgramaFidelidadeAdministradoraBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ParametroProgramaFidelidadeAdministradoraServidorBO As New ParametroProgramaFidelidadeAdministradoraBO(ParametroProgramaFidelidadeAdministradoraServidorBP.BDados)

            ArrayChave = SincronizacaoBO.DsChave.Split(";")
            IdProgramaFidelidade = ArrayChave(0)
            IdPessoa = ArrayChave(1)

            ParametroProgramaFidelidadeAdministradoraServidorBO = ParametroProgramaFidelidadeAdministradoraServidorBP._obter(IdProgramaFidelidade, IdPessoa)

            If Not ParametroProgramaFidelidadeAdministradoraServidorBO Is Nothing Then
                ParametroProgramaFidelidadeAdministradoraServidorBO.DefinirBDados(ParametroProgramaFidelidadeAdministradoraServidorBP.BDados)

                ParametroProgramaFidelidadeAdministradoraServidorBO._consultar()
                ParametroProgramaFidelidadeAdministradoraServidorBO.IcSincronizando = True
                ParametroProgramaFidelidadeAdministradoraServidorBO._excluir()
            End If

            ' The local entry is removed only after the server deletion, so an exception in
            ' _excluir keeps it available instead of dropping it.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ParametroProgramaFidelidadeAdministradora", ex.Message, Enumerador.AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function
#End Region

#Region "Exclusao Paramêtro Programa Fidelidade"
    ''' <summary>
    ''' Single-field key IdProgramaFidelidade. Only the first field of DsChave is read, so an empty
    ''' DsChave reaches _obter as an empty string.
    ''' </summary>
    Private Function _excluirParametroProgramaFidelidadeServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrayChave() As String = Nothing
            Dim IdProgramaFidelidade As String = Nothing

            Dim ParametroProgramaFidelidadeServidorBP As New ParametroProgramaFidelidadeBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ParametroProgramaFidelidadeServidorBO As New ParametroProgramaFidelidadeBO(ParametroProgramaFidelidadeServidorBP.BDados)

            ArrayChave = SincronizacaoBO.DsChave.Split(";")
            IdProgramaFidelidade = ArrayChave(0)

            ParametroProgramaFidelidadeServidorBO = ParametroProgramaFidelidadeServidorBP._obter(IdProgramaFidelidade)

            If Not ParametroProgramaFidelidadeServidorBO Is Nothing Then
                ParametroProgramaFidelidadeServidorBO.DefinirBDados(ParametroProgramaFidelidadeServidorBP.BDados)

                ParametroProgramaFidelidadeServidorBO._consultar()
                ParametroProgramaFidelidadeServidorBO.IcSincronizando = True
                ParametroProgramaFidelidadeServidorBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            ' True here covers both a deleted server row and a row that _obter did not find; the
            ' caller cannot tell the two apart from the return value.
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ParametroProgramaFidelidade", ex.Message, Enumerador.AndamentoProcessamento.ErroProcessamento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' As elsewhere, False means the local synchronization entry for IdSincronizacao was
            ' not removed by this call.
            Return False
        End Try

    End Function
#End Region

End Class
