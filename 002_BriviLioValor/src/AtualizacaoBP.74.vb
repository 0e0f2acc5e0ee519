' Applies deletions received through synchronization to the local database, with one private
' function per table, each driven by a SincronizacaoBO whose DsChave holds that record's key
' fields separated by semicolons. Every function splits the key, converts each part to the type
' its table's _obter lookup expects, loads the matching record through a BP bound to LocalBDados
' and usuarioVO, and deletes it with IcSincronizando set. After the local step it calls
' _excluirSincronizacaoServidor for the entry and returns True. Any exception raised before that
' call, from a short key to a failed conversion or delete, skips it, is reported through Andamento
' and the text log, and yields False.
Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP

#Region "Eventos"
#End Region

#Region "Atributos"

#End Region

#Region "Construtores"

#End Region

#Region "Propriedades"

#End Region

#Region "Metodos"

#Region "Exclusao Local"
    ''' <summary>
    ''' Deletes a RegistroLoteArquivoCNAB240 row whose key arrives as four integer fields: header,
    ''' bank, batch and segment E identifiers. For example, DsChave "1;10;2;5" becomes _obter(1, 10,
    ''' 2, 5). QtTotalDeRegistro and QtRegistroProcessado are only passed through to the Andamento
    ''' event on failure; the function never changes them.
    ''' </summary>
    Private Function _excluirRegistroLoteArquivoCNAB240Local(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim RegistroLoteArquivoCNAB240BP As New RegistroLoteArquivoCNAB240BP(LocalBDados, usuarioVO)

            Dim RegistroLoteArquivoCNAB240BO As New RegistroLoteArquivoCNAB240BO(LocalBDados)

            ' Split gives one element per semicolon-delimited field. A key with fewer than four
            ' fields makes Chave(3) throw IndexOutOfRangeException, which the Catch turns into
            ' False, and any extra fields are ignored.
            Dim Chave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdentificadorDoRegistroHeaderDeArquivo As String = Chave(0)
            Dim CodigoDoBanco As String = Chave(1)
            Dim CodigoDoLoteDeServico As String = Chave(2)
            Dim IdentificadorDoRegistroDetalheSegmentoE As String = Chave(3)

            ' CInt throws on text that is not numeric, such as an empty field, so a malformed key
            ' fails here before anything is deleted.
            RegistroLoteArquivoCNAB240BO = RegistroLoteArquivoCNAB240BP._obter(CInt(IdentificadorDoRegistroHeaderDeArquivo), CInt(CodigoDoBanco), CInt(CodigoDoLoteDeServico), CInt(IdentificadorDoRegistroDetalheSegmentoE))

            ' When _obter finds no local row, the delete is skipped but the server entry is still
            ' removed and True is returned. A deletion that was already applied therefore counts
            ' as done.
            If RegistroLoteArquivoCNAB240BO IsNot Nothing Then
                With RegistroLoteArquivoCNAB240BO
                    ' The returned object is bound to LocalBDados before the reload and the
                    ' delete, so both run against the local database.
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    ' The synchronizing flag is set after _consultar and just before _excluir, so
                    ' it is the last change made to the object before the delete.
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' This is reached only when the lookup and delete raised nothing, so a failed local
            ' deletion leaves the server entry untouched.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The exception text is reported with the Erro state and the caller's counts
            ' unchanged, so the caller can keep going and simply receives False.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela RegistroLoteArquivoCNAB240", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a RegistroE3 row keyed by "IdReceita;DtCadastro". Only the first field goes through
    ''' CInt. DtCadastro is passed to _obter as raw text, so its format is whatever _obter accepts.
    ''' </summary>
    Private Function _excluirRegistroE3Local(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim RegistroE3BP As New RegistroE3BP(LocalBDados, usuarioVO)

            Dim RegistroE3BO As New RegistroE3BO(LocalBDados)

            Dim Chave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdReceita As String = Chave(0)
            Dim DtCadastro As String = Chave(1)

            ' If IdReceita is not numeric or the key has a single field, the exception reaches the
            ' Catch and the function returns False.
            RegistroE3BO = RegistroE3BP._obter(CInt(IdReceita), DtCadastro)

            If RegistroE3BO IsNot Nothing Then
                With RegistroE3BO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' The server entry is cleared both when the row was deleted and when _obter returned
            ' Nothing.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela RegistroE3", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a RegistroE2 row keyed by "IdReceita;TipoSaldo", both integers. For example, "12;3"
    ''' becomes _obter(12, 3).
    ''' </summary>
    Private Function _excluirRegistroE2Local(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim RegistroE2BP As New RegistroE2BP(LocalBDados, usuarioVO)

            Dim RegistroE2BO As New RegistroE2BO(LocalBDados)

            Dim Chave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdReceita As String = Chave(0)
            Dim TipoSaldo As String = Chave(1)

            ' A key such as "12" with no second field throws at Chave(1), before this lookup, and
            ' is reported as an error.
            RegistroE2BO = RegistroE2BP._obter(CInt(IdReceita), CInt(TipoSaldo))

            If RegistroE2BO IsNot Nothing Then
                With RegistroE2BO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela RegistroE2", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a RegistroDeSaidaICMS row from an eight-field key in this order: emitter, model,
    ''' series, date, UF, recipient, ICMS rate and base reduction. The recipient comes sixth here,
    ''' unlike the entry-side function below, so keys for the two tables are not interchangeable.
    ''' </summary>
    Private Function _excluirRegistroDeSaidaICMSLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim RegistroDeSaidaICMSBP As New RegistroDeSaidaICMSBP(LocalBDados, usuarioVO)

            Dim RegistroDeSaidaICMSBO As New RegistroDeSaidaICMSBO(LocalBDados)

            Dim Chave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdentificadorEntidadeEmitente As String = Chave(0)
            Dim Modelo As String = Chave(1)
            Dim Serie As String = Chave(2)
            Dim Data As String = Chave(3)
            Dim UF As String = Chave(4)
            Dim IdentificadorEntidadeDestinatario As String = Chave(5)
            Dim PoAliquotaIcms As String = Chave(6)
            Dim PoReducaoDaBase As String = Chave(7)

            ' CByte limits the series to 0–255, so a series such as "300" throws
            ' OverflowException. CDate parses Data using the current culture's date rules. CInt
            ' rounds a fractional rate to a whole number, while CDec keeps the decimals of the
            ' base reduction.
            RegistroDeSaidaICMSBO = RegistroDeSaidaICMSBP._obter(CInt(IdentificadorEntidadeEmitente), CInt(Modelo), CByte(Serie), CDate(Data), CInt(UF), CInt(IdentificadorEntidadeDestinatario), CInt(PoAliquotaIcms), CDec(PoReducaoDaBase))

            If RegistroDeSaidaICMSBO IsNot Nothing Then
                With RegistroDeSaidaICMSBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' Reached only when every conversion and the delete succeeded, or when no matching row
            ' existed.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela RegistroDeSaidaICMS", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a RegistroDeEntradaICMS row from an eight-field key in this order: emitter,
    ''' recipient, model, series, date, UF, ICMS rate and base reduction. Data is converted with
    ''' CInt rather than CDate, so this key must carry the date as integer text, and text in a date
    ''' format fails the conversion.
    ''' </summary>
    Private Function _excluirRegistroDeEntradaICMSLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim RegistroDeEntradaICMSBP As New RegistroDeEntradaICMSBP(LocalBDados, usuarioVO)

            Dim RegistroDeEntradaICMSBO As New RegistroDeEntradaICMSBO(LocalBDados)

            Dim Chave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdentificadorEntidadeEmitente As String = Chave(0)
            Dim IdentificadorEntidadeDestinatario As String = Chave(1)
            Dim Modelo As String = Chave(2)
            Dim Serie As String = Chave(3)
            Dim Data As String = Chave(4)
            Dim UF As String = Chave(5)
            Dim PoAliquotaIcms As String = Chave(6)
            Dim PoReducaoDaBase As String = Chave(7)

            ' The same range rules as the exit side apply: the series must fit in a byte, the rate
            ' is rounded by CInt, and only the last field keeps decimals.
            RegistroDeEntradaICMSBO = RegistroDeEntradaICMSBP._obter(CInt(IdentificadorEntidadeEmitente), CInt(IdentificadorEntidadeDestinatario), CInt(Modelo), CByte(Serie), CInt(Data), CInt(UF), CInt(PoAliquotaIcms), CDec(PoReducaoDaBase))

            If RegistroDeEntradaICMSBO IsNot Nothing Then
                With RegistroDeEntradaICMSBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela RegistroDeEntradaICMS", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a ReducaoZ row keyed by "DtEmissao;DtMovimento;CrZ". The first field is converted
    ''' with CInt, the second with CDate and the counter with CByte, so a counter above 255
    ''' overflows and the function returns False.
    ''' </summary>
    Private Function _excluirReducaoZLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ReducaoZBP As New ReducaoZBP(LocalBDados, usuarioVO)

            Dim ReducaoZBO As New ReducaoZBO(LocalBDados)

            Dim Chave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim DtEmissao As String = Chave(0)
            Dim DtMovimento As String = Chave(1)
            Dim CrZ As String = Chave(2)

            ' Conversions happen in argument order, so the first bad field raises the exception.
            ReducaoZBO = ReducaoZBP._obter(CInt(DtEmissao), CDate(DtMovimento), CByte(CrZ))

            If ReducaoZBO IsNot Nothing Then
                With ReducaoZBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ReducaoZ", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a Receita row keyed by account code and revenue code. For example, DsChave "100;4"
    ''' becomes _obter(100, 4).
    ''' </summary>
    Private Function _excluirReceitaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ReceitaBP As New ReceitaBP(LocalBDados, usuarioVO)

            Dim ReceitaBO As New ReceitaBO(LocalBDados)

            Dim Chave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim CodDaConta As String = Chave(0)
            Dim CodDaReceita As String = Chave(1)

            ReceitaBO = ReceitaBP._obter(CInt(CodDaConta), CInt(CodDaReceita))

            ' Each deletion reloads the record with _consultar before calling _excluir, as every
            ' other function here does.
            If ReceitaBO IsNot Nothing Then
                With ReceitaBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Receita", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a RecebivelCartao row keyed by "IdentificadorEntidade;Operadora", both converted
    ''' with CInt.
    ''' </summary>
    Private Function _excluirRecebivelCartaoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim RecebivelCartaoBP As New RecebivelCartaoBP(LocalBDados, usuarioVO)

            Dim RecebivelCartaoBO As New RecebivelCartaoBO(LocalBDados)

            Dim Chave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdentificadorEntidade As String = Chave(0)
            Dim Operadora As String = Chave(1)

            RecebivelCartaoBO = RecebivelCartaoBP._obter(CInt(IdentificadorEntidade), CInt(Operadora))

            If RecebivelCartaoBO IsNot Nothing Then
                With RecebivelCartaoBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' Clearing the server entry follows the local step unconditionally within the Try,
            ' whether or not a local row existed.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela RecebivelCartao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a RecebimentoPorLanCcPessoa row from five fields. The second field, read into data,
    ''' goes through CInt, and the third, read into numDocumento, goes through CDate. The key must
    ''' therefore be ordered company, integer, date, account, counter for the conversions to
    ''' succeed.
    ''' </summary>
    Private Function _excluirRecebimentoPorLanCcPessoaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim RecebimentoPorLanCcPessoaBP As New RecebimentoPorLanCcPessoaBP(LocalBDados, usuarioVO)

            Dim RecebimentoPorLanCcPessoaBO As New RecebimentoPorLanCcPessoaBO(LocalBDados)

            Dim Chave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim idEmpresa As String = Chave(0)
            Dim data As String = Chave(1)
            Dim numDocumento As String = Chave(2)
            Dim codDaConta As String = Chave(3)
            Dim contador As String = Chave(4)

            ' A key whose third field is not a parseable date throws here, and the Catch returns
            ' False without touching the server entry.
            RecebimentoPorLanCcPessoaBO = RecebimentoPorLanCcPessoaBP._obter(CInt(idEmpresa), CInt(data), CDate(numDocumento), CInt(codDaConta), CInt(contador))

            If RecebimentoPorLanCcPessoaBO IsNot Nothing Then
                With RecebimentoPorLanCcPessoaBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela RecebimentoPorLanCcPessoa", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a RecebimentoPorLanCcBancaria row keyed by company, current account and counter, all
    ''' integers. For example, "1;20;3" becomes _obter(1, 20, 3).
    ''' </summary>
    Private Function _excluirRecebimentoPorLanCcBancariaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim RecebimentoPorLanCcBancariaBP As New RecebimentoPorLanCcBancariaBP(LocalBDados, usuarioVO)

            Dim RecebimentoPorLanCcBancariaBO As New RecebimentoPorLanCcBancariaBO(LocalBDados)

            Dim Chave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim idEmpresa As String = Chave(0)
            Dim codContaCorrente As String = Chave(1)
            Dim contador As String = Chave(2)

            RecebimentoPorLanCcBancariaBO = RecebimentoPorLanCcBancariaBP._obter(CInt(idEmpresa), CInt(codContaCorrente), CInt(contador))

            If RecebimentoPorLanCcBancariaBO IsNot Nothing Then
                With RecebimentoPorLanCcBancariaBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' Clears the server entry after the local step, as the other functions do.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela RecebimentoPorLanCcBancaria", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a RecebimentoPorCaixa row keyed by branch, document number and counter, all
    ''' converted with CInt.
    ''' </summary>
    Private Function _excluirRecebimentoPorCaixaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim RecebimentoPorCaixaBP As New RecebimentoPorCaixaBP(LocalBDados, usuarioVO)

            Dim RecebimentoPorCaixaBO As New RecebimentoPorCaixaBO(LocalBDados)

            Dim Chave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim idFilialEmpresa As String = Chave(0)
            Dim numDocumento As String = Chave(1)
            Dim contador As String = Chave(2)

            ' A document number beyond the Int32 range overflows in CInt and is reported as an
            ' error.
            RecebimentoPorCaixaBO = RecebimentoPorCaixaBP._obter(CInt(idFilialEmpresa), CInt(numDocumento), CInt(contador))

            If RecebimentoPorCaixaBO IsNot Nothing Then
                With RecebimentoPorCaixaBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela RecebimentoPorCaixa", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a RecebimentoPeloECF row from five fields converted in this order: CInt, CDate,
    ''' CInt, CByte, CInt. Because gtFinal goes through CInt, a value above Int32.MaxValue throws
    ''' OverflowException. The Z counter must be between 0 and 255.
    ''' </summary>
    Private Function _excluirRecebimentoPeloECFLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim RecebimentoPeloECFBP As New RecebimentoPeloECFBP(LocalBDados, usuarioVO)

            Dim RecebimentoPeloECFBO As New RecebimentoPeloECFBO(LocalBDados)

            Dim Chave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim idFilialEmpresa As String = Chave(0)
            Dim data As String = Chave(1)
            Dim gtFinal As String = Chave(2)
            Dim contadorDeREGZ As String = Chave(3)
            Dim contador As String = Chave(4)

            ' Any conversion failure here skips both the local delete and the server cleanup.
            RecebimentoPeloECFBO = RecebimentoPeloECFBP._obter(CInt(idFilialEmpresa), CDate(data), CInt(gtFinal), CByte(contadorDeREGZ), CInt(contador))

            If RecebimentoPeloECFBO IsNot Nothing Then
                With RecebimentoPeloECFBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' Reached after a successful delete or a missing row, matching the success path of
            ' every function in this region.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The table name in the message identifies which per-table deletion failed, since all
            ' of these functions share the same event and the same log category.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela RecebimentoPeloECF", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
#End Region

#End Region

End Class
