' Deletes records on the server database that synchronization entries mark as removed, with one
' private function per table, and then drops the matching local synchronization entry. Each
' function splits SincronizacaoBO.DsChave on semicolons into a positional key and converts the
' parts to the types that table's BP._obter expects. It then loads the record through a BP built
' on the shared ServidorBDados connection and usuarioVO. A record that is found is bound to the
' BP's BDados, consulted, flagged with IcSincronizando and deleted; a record that is not found is
' treated as already gone. _excluirSincronizacaoLocal runs and True is returned only when nothing
' throws; any failure raises the Andamento event, writes the error to the text log and returns
' False.
Imports BriviLio.Valor.Controlador.BasicoBO
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.OFX
Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP


    ''' <summary>
    ''' The key layout is IdEmpresa;IdEmpenho;CdMunicipio. For DsChave "7;42;100" it loads company 7
    ''' and empenho 42, and passes the last part as the text "100" without conversion. The two count
    ''' parameters are used only in the progress event raised on failure.
    ''' </summary>
    Private Function _excluirEmpenhoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try


            ' ServidorBDados and usuarioVO belong to the partial class, and every function here
            ' builds its BP on them, so each delete runs against the connection held in
            ' ServidorBDados.
            Dim EmpenhoBP As New EmpenhoBP(ServidorBDados, usuarioVO)
            Dim EmpenhoBO As New EmpenhoBO(EmpenhoBP.BDados)

            ' Split keeps empty fields and ignores any beyond the ones read. A key with fewer than
            ' three parts throws IndexOutOfRangeException, which the Catch turns into a False
            ' result before anything is deleted.
            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa = vDsChave(0)
            Dim IdEmpenho = vDsChave(1)
            Dim CdMunicipio = vDsChave(2)


            ' CInt throws InvalidCastException on non-numeric text, such as "abc" in the first
            ' field, so a malformed key also ends in the Catch with no server change.
            EmpenhoBO = EmpenhoBP._obter(CInt(IdEmpresa), CInt(IdEmpenho), CdMunicipio)

            ' Nothing means the row is not on the server. No delete is attempted, but the local
            ' entry is still removed below, so repeating an exclusion that already happened
            ' completes instead of failing.
            If Not EmpenhoBO Is Nothing Then
                ' DefinirBDados attaches the returned object to this BP's BDados before _consultar
                ' loads its data. IcSincronizando is set before _excluir so that the deletion runs
                ' with that flag on.
                EmpenhoBO.DefinirBDados(EmpenhoBP.BDados)
                EmpenhoBO._consultar()
                EmpenhoBO.IcSincronizando = True
                EmpenhoBO._excluir()

            End If

            'Apaga Sincronizacao Local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            ' Reached only when the server-side steps and the local removal all returned without
            ' throwing.
            Return True

        Catch ex As Exception
            ' Reports the error through Andamento with kind Exclusao, passing the processed count
            ' and the total. The label names the table so the listener can tell which deletion
            ' failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Empenho", ex.Message, AndamentoProcessamento.Exclusao, QtTotalDeRegistro)
            ' The full exception is logged under "Sincronizacao". Unless the exception came from
            ' the local removal itself, the local synchronization entry was not removed by this
            ' call.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' The key layout is IdEmpresa;DtMovimento;IdECF. DtMovimento is parsed with CDate, which
    ''' follows the current culture, so the text must be in a format that culture accepts. IdECF
    ''' goes through CByte and must be between 0 and 255.
    ''' </summary>
    Private Function _excluirECFRegistro60MestreServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try


            Dim ECFRegistro60MestreBP As New ECFRegistro60MestreBP(ServidorBDados, usuarioVO)
            Dim ECFRegistro60MestreBO As New ECFRegistro60MestreBO(ECFRegistro60MestreBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa = vDsChave(0)
            Dim DtMovimento = vDsChave(1)
            Dim IdECF = vDsChave(2)


            ' For example, an IdECF of "300" makes CByte throw OverflowException, which ends in
            ' the Catch with False and no deletion.
            ECFRegistro60MestreBO = ECFRegistro60MestreBP._obter(CInt(IdEmpresa), CDate(DtMovimento), CByte(IdECF))

            If Not ECFRegistro60MestreBO Is Nothing Then
                ECFRegistro60MestreBO.DefinirBDados(ECFRegistro60MestreBP.BDados)
                ECFRegistro60MestreBO._consultar()
                ECFRegistro60MestreBO.IcSincronizando = True
                ECFRegistro60MestreBO._excluir()

            End If

            'Apaga Sincronizacao Local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ECFRegistro60Mestre", ex.Message, AndamentoProcessamento.Exclusao, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' The key layout has four fields: IdEmpresa;CdSerieECF;DtMovimento;IdECF. CdSerieECF stays a
    ''' string, while the date and the ECF number are converted as in the Mestre variant.
    ''' </summary>
    Private Function _excluirECFRegistro60AnaliticoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try


            Dim ECFRegistro60AnaliticoBP As New ECFRegistro60AnaliticoBP(ServidorBDados, usuarioVO)
            Dim ECFRegistro60AnaliticoBO As New ECFRegistro60AnaliticoBO(ECFRegistro60AnaliticoBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa = vDsChave(0)
            Dim CdSerieECF = vDsChave(1)
            Dim DtMovimento = vDsChave(2)
            Dim IdECF = vDsChave(3)


            ' A key with only three parts fails at vDsChave(3) with IndexOutOfRangeException and
            ' returns False.
            ECFRegistro60AnaliticoBO = ECFRegistro60AnaliticoBP._obter(CInt(IdEmpresa), CdSerieECF, CDate(DtMovimento), CByte(IdECF))

            If Not ECFRegistro60AnaliticoBO Is Nothing Then
                ECFRegistro60AnaliticoBO.DefinirBDados(ECFRegistro60AnaliticoBP.BDados)
                ECFRegistro60AnaliticoBO._consultar()
                ECFRegistro60AnaliticoBO.IcSincronizando = True
                ECFRegistro60AnaliticoBO._excluir()

            End If

            'Apaga Sincronizacao Local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ECFRegistro60Analitico", ex.Message, AndamentoProcessamento.Exclusao, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key layout is IdEmpresa;IdECF. For "5;12" it loads ECF 12 of company 5, and CByte limits
    ''' the ECF number to 0 through 255.
    ''' </summary>
    Private Function _excluirECFServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try


            Dim ECFBP As New ECFBP(ServidorBDados, usuarioVO)
            Dim ECFBO As New ECFBO(ECFBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa = vDsChave(0)
            Dim IdECF = vDsChave(1)


            ECFBO = ECFBP._obter(CInt(IdEmpresa), CByte(IdECF))

            If Not ECFBO Is Nothing Then
                ECFBO.DefinirBDados(ECFBP.BDados)
                ECFBO._consultar()
                ECFBO.IcSincronizando = True
                ECFBO._excluir()

            End If

            'Apaga Sincronizacao Local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ECF", ex.Message, AndamentoProcessamento.Exclusao, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Unlike most of these keys, the code comes first: CdEan;IdEmpresa;IdProduto. CdEan is passed
    ''' as text, so leading zeros are kept, while the other two parts go through CInt.
    ''' </summary>
    Private Function _excluirEAN13Servidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try


            Dim EAN13BP As New EAN13BP(ServidorBDados, usuarioVO)
            Dim EAN13BO As New EAN13BO(EAN13BP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CdEan = vDsChave(0)
            Dim IdEmpresa = vDsChave(1)
            Dim IdProduto = vDsChave(2)


            EAN13BO = EAN13BP._obter(CdEan, CInt(IdEmpresa), CInt(IdProduto))

            ' As in the other tables, a missing EAN13 row still lets the local entry be removed
            ' and the function return True.
            If Not EAN13BO Is Nothing Then
                EAN13BO.DefinirBDados(EAN13BP.BDados)
                EAN13BO._consultar()
                EAN13BO.IcSincronizando = True
                EAN13BO._excluir()

            End If

            'Apaga Sincronizacao Local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela EAN13", ex.Message, AndamentoProcessamento.Exclusao, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' The key layout is IdFechamentoCaixa;IdTurno, with no company field. Both parts must convert
    ''' with CInt, so "15;2" loads IdFechamentoCaixa 15 and IdTurno 2.
    ''' </summary>
    Private Function _excluirDivergenciaCaixaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try


            Dim DivergenciaCaixaBP As New DivergenciaCaixaBP(ServidorBDados, usuarioVO)
            Dim DivergenciaCaixaBO As New DivergenciaCaixaBO(DivergenciaCaixaBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdFechamentoCaixa = vDsChave(0)
            Dim IdTurno = vDsChave(1)


            DivergenciaCaixaBO = DivergenciaCaixaBP._obter(CInt(IdFechamentoCaixa), CInt(IdTurno))

            If Not DivergenciaCaixaBO Is Nothing Then
                DivergenciaCaixaBO.DefinirBDados(DivergenciaCaixaBP.BDados)
                DivergenciaCaixaBO._consultar()
                DivergenciaCaixaBO.IcSincronizando = True
                DivergenciaCaixaBO._excluir()

            End If

            'Apaga Sincronizacao Local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela DivergenciaCaixa", ex.Message, AndamentoProcessamento.Exclusao, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' The key order is IdDespesa;IdEmpresa, the reverse of most tables here, and _obter receives
    ''' the values in that same order. For "42;7", IdDespesa is 42 and IdEmpresa is 7.
    ''' </summary>
    Private Function _excluirDespesaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try


            Dim DespesaBP As New DespesaBP(ServidorBDados, usuarioVO)
            Dim DespesaBO As New DespesaBO(DespesaBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdDespesa = vDsChave(0)
            Dim IdEmpresa = vDsChave(1)


            DespesaBO = DespesaBP._obter(CInt(IdDespesa), CInt(IdEmpresa))

            If Not DespesaBO Is Nothing Then
                DespesaBO.DefinirBDados(DespesaBP.BDados)
                DespesaBO._consultar()
                DespesaBO.IcSincronizando = True
                DespesaBO._excluir()

            End If

            'Apaga Sincronizacao Local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Despesa", ex.Message, AndamentoProcessamento.Exclusao, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' The key layout is IdEmpresa;CdModelo;IdNotaSaida. CdModelo is narrowed by CByte to 0 through
    ''' 255 and passed between the company and the note id.
    ''' </summary>
    Private Function _excluirDescontoFidelidadeAdministradoraNotaSaidaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try


            Dim DescontoFidelidadeAdministradoraNotaSaidaBP As New DescontoFidelidadeAdministradoraNotaSaidaBP(ServidorBDados, usuarioVO)
            Dim DescontoFidelidadeAdministradoraNotaSaidaBO As New DescontoFidelidadeAdministradoraNotaSaidaBO(DescontoFidelidadeAdministradoraNotaSaidaBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa = vDsChave(0)
            Dim CdModelo = vDsChave(1)
            Dim IdNotaSaida = vDsChave(2)


            DescontoFidelidadeAdministradoraNotaSaidaBO = DescontoFidelidadeAdministradoraNotaSaidaBP._obter(CInt(IdEmpresa), CByte(CdModelo), CInt(IdNotaSaida))

            If Not DescontoFidelidadeAdministradoraNotaSaidaBO Is Nothing Then
                DescontoFidelidadeAdministradoraNotaSaidaBO.DefinirBDados(DescontoFidelidadeAdministradoraNotaSaidaBP.BDados)
                DescontoFidelidadeAdministradoraNotaSaidaBO._consultar()
                DescontoFidelidadeAdministradoraNotaSaidaBO.IcSincronizando = True
                DescontoFidelidadeAdministradoraNotaSaidaBO._excluir()

            End If

            'Apaga Sincronizacao Local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela DescontoFidelidadeAdministradoraNotaSaida", ex.Message, AndamentoProcessamento.Exclusao, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' The key layout is IdEmpresa;IdAbastecimento, with both parts converted by CInt before
    ''' _obter.
    ''' </summary>
    Private Function _excluirDescontoFidelidadeAdministradoraAbastecimentoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try


            Dim DescontoFidelidadeAdministradoraAbastecimentoBP As New DescontoFidelidadeAdministradoraAbastecimentoBP(ServidorBDados, usuarioVO)
            Dim DescontoFidelidadeAdministradoraAbastecimentoBO As New DescontoFidelidadeAdministradoraAbastecimentoBO(DescontoFidelidadeAdministradoraAbastecimentoBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa = vDsChave(0)
            Dim IdAbastecimento = vDsChave(1)


            DescontoFidelidadeAdministradoraAbastecimentoBO = DescontoFidelidadeAdministradoraAbastecimentoBP._obter(CInt(IdEmpresa), CInt(IdAbastecimento))

            If Not DescontoFidelidadeAdministradoraAbastecimentoBO Is Nothing Then
                DescontoFidelidadeAdministradoraAbastecimentoBO.DefinirBDados(DescontoFidelidadeAdministradoraAbastecimentoBP.BDados)
                DescontoFidelidadeAdministradoraAbastecimentoBO._consultar()
                DescontoFidelidadeAdministradoraAbastecimentoBO.IcSincronizando = True
                DescontoFidelidadeAdministradoraAbastecimentoBO._excluir()

            End If

            'Apaga Sincronizacao Local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela DescontoFidelidadeAdministradoraAbastecimento", ex.Message, AndamentoProcessamento.Exclusao, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' The key layout is IdEmpresa;IdAdministradoraFidelidade. A value beyond the Integer range
    ''' makes CInt throw OverflowException, and the function then returns False.
    ''' </summary>
    Private Function _excluirDescontoFidelidadeAdministradoraServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try


            Dim DescontoFidelidadeAdministradoraBP As New DescontoFidelidadeAdministradoraBP(ServidorBDados, usuarioVO)
            Dim DescontoFidelidadeAdministradoraBO As New DescontoFidelidadeAdministradoraBO(DescontoFidelidadeAdministradoraBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa = vDsChave(0)
            Dim IdAdministradoraFidelidade = vDsChave(1)


            DescontoFidelidadeAdministradoraBO = DescontoFidelidadeAdministradoraBP._obter(CInt(IdEmpresa), CInt(IdAdministradoraFidelidade))

            If Not DescontoFidelidadeAdministradoraBO Is Nothing Then
                DescontoFidelidadeAdministradoraBO.DefinirBDados(DescontoFidelidadeAdministradoraBP.BDados)
                DescontoFidelidadeAdministradoraBO._consultar()
                DescontoFidelidadeAdministradoraBO.IcSincronizando = True
                DescontoFidelidadeAdministradoraBO._excluir()

            End If

            'Apaga Sincronizacao Local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela DescontoFidelidadeAdministradora", ex.Message, AndamentoProcessamento.Exclusao, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' The key layout is IdEmpresa;IdDescontinuidadeEncerranteBico. It follows the same load, flag
    ''' and delete sequence as the other tables, and removes the local entry even when the record is
    ''' absent.
    ''' </summary>
    Private Function _excluirDescontinuidadeEncerranteBicoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try


            Dim DescontinuidadeEncerranteBicoBP As New DescontinuidadeEncerranteBicoBP(ServidorBDados, usuarioVO)
            Dim DescontinuidadeEncerranteBicoBO As New DescontinuidadeEncerranteBicoBO(DescontinuidadeEncerranteBicoBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa = vDsChave(0)
            Dim IdDescontinuidadeEncerranteBico = vDsChave(1)


            DescontinuidadeEncerranteBicoBO = DescontinuidadeEncerranteBicoBP._obter(CInt(IdEmpresa), CInt(IdDescontinuidadeEncerranteBico))

            If Not DescontinuidadeEncerranteBicoBO Is Nothing Then
                DescontinuidadeEncerranteBicoBO.DefinirBDados(DescontinuidadeEncerranteBicoBP.BDados)
                DescontinuidadeEncerranteBicoBO._consultar()
                DescontinuidadeEncerranteBicoBO.IcSincronizando = True
                DescontinuidadeEncerranteBicoBO._excluir()

            End If

            'Apaga Sincronizacao Local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela DescontinuidadeEncerranteBico", ex.Message, AndamentoProcessamento.Exclusao, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' The key layout is IdEmpresa;IdDescarga;CdModelo. Here CdModelo is the last field and goes
    ''' through CByte, whereas in the NotaSaida discount key it is the middle one.
    ''' </summary>
    Private Function _excluirDescargaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try


            Dim DescargaBP As New DescargaBP(ServidorBDados, usuarioVO)
            Dim DescargaBO As New DescargaBO(DescargaBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa = vDsChave(0)
            Dim IdDescarga = vDsChave(1)
            Dim CdModelo = vDsChave(2)


            ' For example, "7;310;55" gives IdEmpresa 7, IdDescarga 310 and CdModelo 55, while a
            ' CdModelo of "256" would overflow CByte and return False.
            DescargaBO = DescargaBP._obter(CInt(IdEmpresa), CInt(IdDescarga), CByte(CdModelo))

            If Not DescargaBO Is Nothing Then
                DescargaBO.DefinirBDados(DescargaBP.BDados)
                DescargaBO._consultar()
                DescargaBO.IcSincronizando = True
                DescargaBO._excluir()

            End If

            'Apaga Sincronizacao Local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Descarga", ex.Message, AndamentoProcessamento.Exclusao, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' The key layout is IdEmpresa;IdDesbloqueioBico, with both parts converted by CInt. On
    ''' failure, the Andamento label names the DesbloqueioBico table.
    ''' </summary>
    Private Function _excluirDesbloqueioBicoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try


            Dim DesbloqueioBicoBP As New DesbloqueioBicoBP(ServidorBDados, usuarioVO)
            Dim DesbloqueioBicoBO As New DesbloqueioBicoBO(DesbloqueioBicoBP.BDados)

            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa = vDsChave(0)
            Dim IdDesbloqueioBico = vDsChave(1)


            DesbloqueioBicoBO = DesbloqueioBicoBP._obter(CInt(IdEmpresa), CInt(IdDesbloqueioBico))

            If Not DesbloqueioBicoBO Is Nothing Then
                DesbloqueioBicoBO.DefinirBDados(DesbloqueioBicoBP.BDados)
                DesbloqueioBicoBO._consultar()
                DesbloqueioBicoBO.IcSincronizando = True
                DesbloqueioBicoBO._excluir()

            End If

            'Apaga Sincronizacao Local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela DesbloqueioBico", ex.Message, AndamentoProcessamento.Exclusao, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

End Class
