' Runs batch actions on incoming notes for a list of NotaFiscalVO selections, and two report
' queries that turn data-reader rows into objects. Each batch method opens the shared BDados
' connection once and reuses one NotaEntradaBO. For each note it clears that object, keys it by
' the current user and the note's CdTipoNF and NoNota, and loads it with _consultar before acting
' on it. After each note the loop pauses one second and raises ProcessandoNotaDeEntrada so a
' listener can follow progress. Exceptions go to the caller, so a failure stops the rest of the
' batch, except the missing-XML case in BaixarXml; Finally always closes the connection.
Imports System.ServiceModel
Imports BriviLio.Valor.Comum
Imports BriviLio.ValorCTe
Imports DFe.Utils
Imports MDFe.Damdfe.Fast
Imports Newtonsoft.Json
Imports FirebirdSql.Data.FirebirdClient

Partial Public Class NotaEntradaBP

#Region "Eventos"

#End Region

#Region "Metodos"

    ''' <summary>
    ''' Asks the SEFAZ for the status of each note that has an NF-e key. blnRet is assigned on every
    ''' pass, so the value returned reflects only the last note in the list; an empty list returns
    ''' True.
    ''' </summary>
    Public Function ConsultarStatusDaNFNoSefaz(ByVal NoNota As ArrayList) As Boolean
        Dim oNotaEntradaBO As New NotaEntradaBO(BDados)
        Dim blnRet As Boolean = True
        Dim blnRetItem As Boolean = True

        Try
            BDados.AbrirConexao()
            For Each oNota In NoNota
                With oNotaEntradaBO
                    ' One business object serves every note, so Limpar must run first to drop the
                    ' previous note's state before the new keys are set.
                    .Limpar()
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .CdTipoNF = CType(oNota, NotaFiscalVO).CdTipoNF
                    .NoNota = CType(oNota, NotaFiscalVO).NoNota
                    ._consultar()
                    ._consultar()
                    ' The progress event fires here, before the status check, and again after the
                    ' pause, so this method raises it twice per note.
                    RaiseEvent ProcessandoNotaDeEntrada()
                    ' Only notes with a stored NF-e key are sent for verification.
                    If .DsChaveNfe <> String.Empty Then
                        blnRet = ._verificarStatusDaNFNoSefaz(.DsChaveNfe)
                    Else
                        blnRet = "0*Não existe chave para essa nota"
                    End If
                End With
                ' The one-second pause follows every note, so a batch of 10 notes takes at least
                ' 10 seconds.
                Threading.Thread.Sleep(1000)
                RaiseEvent ProcessandoNotaDeEntrada()
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        Return blnRet
    End Function

    ''' <summary>
    ''' Sends each note for inutilização with a justification typed by the user for that note.
    ''' blnRet starts True and becomes False once any _inutilizarSefaz call returns False, and never
    ''' goes back to True; for example, results True, False, True give False.
    ''' </summary>
    Public Function InutilizarNfe(ByVal NoNotaList As ArrayList) As Boolean
        Dim oNotaEntradaBO As New NotaEntradaBO(BDados)
        Dim DsJustificativa As String
        Dim blnRet As Boolean = True
        Dim blnRetItem As Boolean = True

        Try
            BDados.AbrirConexao()

            For Each oNota In NoNotaList
                With oNotaEntradaBO
                    .Limpar()
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .CdTipoNF = CType(oNota, NotaFiscalVO).CdTipoNF
                    .NoNota = CType(oNota, NotaFiscalVO).NoNota
                    ._consultar()

                    ' From the second note on, the box is prefilled with the previous answer,
                    ' because DsJustificativa keeps the last justification across passes.
                    .DsJustificativa = InputBox("Digite a justificativa com no minimo de 15 caracteres para Nota : " & .NoNota, "Digite a Justificativa", DsJustificativa)
                    DsJustificativa = .DsJustificativa
                    ' An empty answer, which is also what InputBox returns on Cancel, ends the
                    ' whole batch with False. Notes handled earlier in the loop are not undone,
                    ' and Finally still closes the connection.
                    If .DsJustificativa.Length = 0 Then
                        Return False
                    Else
                        If .DsJustificativa.Length < 15 Then
                            MsgBox("A justificativa tem que ter no minimo 15 caracteres", MsgBoxStyle.Information, "Aviso")
                            CancelarSefaz(NoNotaList)
                        End If
                    End If

                    ' The per-note result only ever lowers the overall result, so one failure is
                    ' enough to make the method return False.
                    blnRetItem = ._inutilizarSefaz()
                    If Not blnRetItem Then
                        blnRet = blnRetItem
                    End If
                End With
                Threading.Thread.Sleep(1000)
                RaiseEvent ProcessandoNotaDeEntrada()
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        Return blnRet
    End Function

    ''' <summary>
    ''' Marks each note as Denegada only in the database, through _alterar; nothing is sent to the
    ''' SEFAZ. The method returns True whenever no exception occurs.
    ''' </summary>
    Public Function DenegarNfeNoBanco(ByVal NoNotaList As ArrayList) As Boolean
        Dim oNotaEntradaBO As New NotaEntradaBO(BDados)
        Dim blnRet As Boolean = True

        Try
            BDados.AbrirConexao()

            For Each oNota In NoNotaList
                With oNotaEntradaBO
                    .Limpar()
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .CdTipoNF = CType(oNota, NotaFiscalVO).CdTipoNF
                    .NoNota = CType(oNota, NotaFiscalVO).NoNota
                    ._consultar()
                    .NoStatusNFe = Enumerador.StatusNFE.Denegada ' Denegada 
                    ._alterar()
                End With
                Threading.Thread.Sleep(1000)
                RaiseEvent ProcessandoNotaDeEntrada()
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        Return blnRet
    End Function

    ''' <summary>
    ''' Uses the same per-note justification prompt as InutilizarNfe, but each note goes through
    ''' _cancelarSefaz. The result is False if any note's cancellation returned False.
    ''' </summary>
    Public Function CancelarSefaz(ByVal NoNotaList As ArrayList) As Boolean
        Dim oNotaEntradaBO As New NotaEntradaBO(BDados)
        Dim DsJustificativa As String
        Dim blnRet As Boolean = True
        Dim blnRetItem As Boolean = True

        Try
            BDados.AbrirConexao()
            For Each oNota In NoNotaList
                With oNotaEntradaBO
                    .Limpar()
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .CdTipoNF = CType(oNota, NotaFiscalVO).CdTipoNF
                    .NoNota = CType(oNota, NotaFiscalVO).NoNota
                    ._consultar()
                    .DsJustificativa = InputBox("Digite a justificativa com no minimo de 15 caracteres para Nota : " & .NoNota, "Digite a Justificativa", DsJustificativa)
                    DsJustificativa = .DsJustificativa
                    ' Returning here leaves the remaining notes uncancelled, while the notes
                    ' already cancelled in this loop stay cancelled.
                    If .DsJustificativa.Length = 0 Then
                        Return False
                    Else
                        If .DsJustificativa.Length < 15 Then
                            MsgBox("A justificativa tem que ter no minimo 15 caracteres", MsgBoxStyle.Information, "Aviso")
                            CancelarSefaz(NoNotaList)
                        End If
                    End If

                    blnRetItem = ._cancelarSefaz()
                    If Not blnRetItem Then
                        blnRet = blnRetItem
                    End If
                End With
                Threading.Thread.Sleep(1000)
                RaiseEvent ProcessandoNotaDeEntrada()
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        Return blnRet
    End Function

    ''' <summary>
    ''' Sends each loaded note by e-mail, passing IcEnviarEmailDoFormulario to _enviarEmail
    ''' unchanged. The method returns True whenever the loop finishes; a failed send can only
    ''' surface as an exception, which stops the remaining notes.
    ''' </summary>
    Public Function EnviarEmail(ByVal NoNota As ArrayList, ByVal IcEnviarEmailDoFormulario As Boolean) As Boolean
        Dim oNotaEntradaBO As New NotaEntradaBO(BDados)

        Try
            BDados.AbrirConexao()
            For Each oNota In NoNota
                With oNotaEntradaBO
                    .Limpar()
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .CdTipoNF = CType(oNota, NotaFiscalVO).CdTipoNF
                    .NoNota = CType(oNota, NotaFiscalVO).NoNota
                    ._consultar()
                    ._enviarEmail(IcEnviarEmailDoFormulario)
                End With
                Threading.Thread.Sleep(1000)
                RaiseEvent ProcessandoNotaDeEntrada()
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Prints the DANFE of each note by calling _imprimirDanfe with the note's own type and False.
    ''' The method returns True when every note is processed without an exception.
    ''' </summary>
    Public Function ImprimirDanfe(ByVal NoNota As ArrayList) As Boolean
        Dim oNotaEntradaBO As New NotaEntradaBO(BDados)
        Dim DsArquivoDanfeNota As String

        Try
            BDados.AbrirConexao()
            For Each oNota In NoNota
                With oNotaEntradaBO
                    .Limpar()
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .CdTipoNF = CType(oNota, NotaFiscalVO).CdTipoNF
                    .NoNota = CType(oNota, NotaFiscalVO).NoNota
                    ._consultar()
                    ._imprimirDanfe(.CdTipoNF, False)

                    DsArquivoDanfeNota = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & .DsChaveNfe & "-Nfe.pdf"
                End With
                Threading.Thread.Sleep(1000)
                RaiseEvent ProcessandoNotaDeEntrada()
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Works like ImprimirDanfe, but after the _imprimirDanfe call it also opens each note's PDF,
    ''' so one viewer is launched per note in the list.
    ''' </summary>
    Public Function VisualizarDanfe(ByVal NoNota As ArrayList) As Boolean
        Dim oNotaEntradaBO As New NotaEntradaBO(BDados)
        Dim DsArquivoDanfeNota As String

        Try
            BDados.AbrirConexao()
            For Each oNota In NoNota
                With oNotaEntradaBO
                    .Limpar()
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .CdTipoNF = CType(oNota, NotaFiscalVO).CdTipoNF
                    .NoNota = CType(oNota, NotaFiscalVO).NoNota
                    ._consultar()
                    ._imprimirDanfe(.CdTipoNF, False)

                    ' The file name depends only on DsChaveNfe: for a key K the file is
                    ' CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\K-Nfe.pdf".
                    DsArquivoDanfeNota = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & .DsChaveNfe & "-Nfe.pdf"
                    ' Process.Start opens the file with the application associated with .pdf. If
                    ' it throws, the exception leaves the loop and the remaining notes are not
                    ' shown.
                    Process.Start(DsArquivoDanfeNota)
                End With
                Threading.Thread.Sleep(1000)
                RaiseEvent ProcessandoNotaDeEntrada()
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Saves each note's XML as DsCaminho\&lt;key&gt;.xml through _baixarXml on the open
    ''' connection. Each note has its own Try, so a note without XML is logged and the batch goes
    ''' on. The result is False if any note lacked XML or any _baixarXml call returned False.
    ''' </summary>
    Public Function BaixarXml(ByVal NoNotaList As ArrayList, ByVal DsCaminho As String) As Boolean
        Dim oNotaEntradaBO As New NotaEntradaBO(BDados)
        Dim blnRet As Boolean = True
        Dim blnRetItem As Boolean = True

        Try
            BDados.AbrirConexao()
            For Each oNota In NoNotaList
                Try
                    With oNotaEntradaBO
                        .Limpar()
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .CdTipoNF = CType(oNota, NotaFiscalVO).CdTipoNF
                        .NoNota = CType(oNota, NotaFiscalVO).NoNota
                        ._consultar()

                        ' When DsChaveNfe is Nothing, no download is tried and blnRetItem keeps
                        ' the value it had after the previous note, which is True for the first
                        ' note.
                        If .DsChaveNfe IsNot Nothing Then
                            blnRetItem = ._baixarXml(BDados.Conexao, DsCaminho & "\" & .DsChaveNfe & ".xml")
                        End If

                        If Not blnRetItem Then
                            blnRet = blnRetItem
                        End If
                    End With
                    Threading.Thread.Sleep(1000)
                    RaiseEvent ProcessandoNotaDeEntrada()
                Catch ex As Exception
                    ' Only the missing-XML error is tolerated, and it is recognised by this
                    ' message text; any other exception is rethrown and aborts the rest of the
                    ' list. A note that ends up here skips the pause and the progress event.
                    If ex.Message.IndexOf("Não foi encontrado Xml para nota de chave :") <> -1 Then
                        blnRet = False
                        ' The line written under "Notas Sem XML" joins the fields with no
                        ' separator, e.g. "Data : <date>Nota : 123Chave : <key>". It uses the
                        ' values _consultar loaded for the failing note.
                        Texto.Escrever(DsCaminho,
                                   "Notas Sem XML",
                                   "Data : " & oNotaEntradaBO.DtEmissao & "Nota : " & oNotaEntradaBO.NoNota & "Chave : " & oNotaEntradaBO.DsChaveNfe
                                   )
                    Else
                        Throw ex
                    End If
                End Try
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        Return blnRet
    End Function

    ''' <summary>
    ''' Returns one NotaEntradaBO per row of the DAL query for the given user and date range, after
    ''' checking the Consultar permission. Only the fields read below are filled; the objects are
    ''' created on BDados but are not loaded with _consultar.
    ''' </summary>
    Public Function Registro88STITNFS(ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date) As List(Of NotaEntradaBO)
        Dim oNotaEntradaDAL As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
        Dim odrLeitor As Common.DbDataReader = Nothing
        Dim oNotaEntradaBOLst As New List(Of NotaEntradaBO)

        Try
            BDados.AbrirConexao()

            ' The permission check runs after the connection is opened, so a refusal still passes
            ' through Finally, which closes it.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The user code comes from the argument, not from Contexto as in the batch methods.
            odrLeitor = oNotaEntradaDAL._registro88STITNFS(BDados, CdPessoaUsuaria, DtInicial, DtFinal)
            Do While odrLeitor.Read
                Dim oNotaEntradaBO As New NotaEntradaBO(BDados)
                With oNotaEntradaBO
                    ' Each column is copied only when it is not DBNull. Otherwise text fields get
                    ' String.Empty, numeric fields get 0, and DtEntrega gets Nothing, the default
                    ' of its type.
                    If odrLeitor("Ds_ModeloNF") IsNot DBNull.Value Then
                        .DsModeloNF = odrLeitor("Ds_ModeloNF")
                    Else
                        .DsModeloNF = String.Empty
                    End If

                    If odrLeitor("Ds_Serie") IsNot DBNull.Value Then
                        .DsSerie = odrLeitor("Ds_Serie")
                    Else
                        .DsSerie = String.Empty
                    End If

                    If odrLeitor("No_Nota") IsNot DBNull.Value Then
                        .NoNota = odrLeitor("No_Nota")
                    Else
                        .NoNota = 0
                    End If

                    If odrLeitor("Cd_CfopItem") IsNot DBNull.Value Then
                        .CdCfop = odrLeitor("Cd_CfopItem")
                    Else
                        .CdCfop = String.Empty
                    End If

                    If odrLeitor("No_SitTributaria") IsNot DBNull.Value Then
                        .NoSitTributaria = odrLeitor("No_SitTributaria")
                    Else
                        .NoSitTributaria = 0
                    End If

                    If odrLeitor("No_Item") IsNot DBNull.Value Then
                        .NoItem = odrLeitor("No_Item")
                    Else
                        .NoItem = 0
                    End If

                    If odrLeitor("Dt_Entrega") IsNot DBNull.Value Then
                        .DtEntrega = odrLeitor("Dt_Entrega")
                    Else
                        .DtEntrega = Nothing
                    End If

                    If odrLeitor("Cd_ProdutoItem") IsNot DBNull.Value Then
                        .CdProdutoItem = odrLeitor("Cd_ProdutoItem")
                    Else
                        .CdProdutoItem = 0
                    End If

                    If odrLeitor("Qt_UnidadeItem") IsNot DBNull.Value Then
                        .QtUnidadeItem = odrLeitor("Qt_UnidadeItem")
                    Else
                        .QtUnidadeItem = 0
                    End If

                    If odrLeitor("Vl_Total") IsNot DBNull.Value Then
                        .VlTotal = odrLeitor("Vl_Total")
                    Else
                        .VlTotal = 0
                    End If

                    If odrLeitor("Vl_Desconto") IsNot DBNull.Value Then
                        .VlDesconto = odrLeitor("Vl_Desconto")
                    Else
                        .VlDesconto = 0
                    End If

                    If odrLeitor("Vl_BaseCalculoIcms") IsNot DBNull.Value Then
                        .VlBaseCalculoIcms = odrLeitor("Vl_BaseCalculoIcms")
                    Else
                        .VlBaseCalculoIcms = 0
                    End If

                    If odrLeitor("Vl_BaseCalculoIcmsSt") IsNot DBNull.Value Then
                        .VlBaseCalculoIcmsSt = odrLeitor("Vl_BaseCalculoIcmsSt")
                    Else
                        .VlBaseCalculoIcmsSt = 0
                    End If

                    If odrLeitor("Tx_IcmsST") IsNot DBNull.Value Then
                        .TxIcmsST = odrLeitor("Tx_IcmsST")
                    Else
                        .TxIcmsST = 0
                    End If

                    If odrLeitor("Tx_Icms") IsNot DBNull.Value Then
                        .TxIcms = odrLeitor("Tx_Icms")
                    Else
                        .TxIcms = 0
                    End If

                    If odrLeitor("Vl_IpiItem") IsNot DBNull.Value Then
                        .VlIpiItem = odrLeitor("Vl_IpiItem")
                    Else
                        .VlIpiItem = 0
                    End If

                    If odrLeitor("Ds_ChaveNfe") IsNot DBNull.Value Then
                        .DsChaveNfe = odrLeitor("Ds_ChaveNfe")
                    Else
                        .DsChaveNfe = String.Empty
                    End If

                End With
                ' Rows are added in reader order, so a note that the query returns on several rows
                ' appears several times in the list.
                oNotaEntradaBOLst.Add(oNotaEntradaBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()

            ' The reader is closed here whether or not the loop finished; it is still Nothing if
            ' the DAL call threw.
            If odrLeitor IsNot Nothing Then
                odrLeitor.Close()
            End If
        End Try

        Return oNotaEntradaBOLst
    End Function

    ''' <summary>
    ''' Lists price data for entry NoEntrada of the given user, one PrecoNotaEntradaVO per row
    ''' returned by _obterPrecoNota. Its columns are read by names without underscores, unlike those
    ''' in Registro88STITNFS.
    ''' </summary>
    Public Function ObterPrecoNota(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As List(Of VO.PrecoNotaEntradaVO)
        Dim oNotaEntradaDAL As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
        Dim odrLeitor As Common.DbDataReader = Nothing
        Dim oNotaEntradaBPLst As New List(Of VO.PrecoNotaEntradaVO)

        Try
            BDados.AbrirConexao()

            odrLeitor = oNotaEntradaDAL._obterPrecoNota(BDados, CdPessoaUsuaria, NoEntrada)
            Do While odrLeitor.Read
                Dim oPrecoNotaEntradaVO As New VO.PrecoNotaEntradaVO
                With oPrecoNotaEntradaVO
                    ' DBNull becomes 0, or String.Empty for NmProduto. As a result, a price or
                    ' margin of zero in the result can also mean that the column was null.
                    If odrLeitor("CdProdutoItem") IsNot DBNull.Value Then
                        .CdProdutoItem = odrLeitor("CdProdutoItem")
                    Else
                        .CdProdutoItem = 0
                    End If

                    If odrLeitor("NmProduto") IsNot DBNull.Value Then
                        .NmProduto = odrLeitor("NmProduto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    If odrLeitor("QtUnidadeItem") IsNot DBNull.Value Then
                        .QtUnidadeItem = odrLeitor("QtUnidadeItem")
                    Else
                        .QtUnidadeItem = 0
                    End If

                    If odrLeitor("VlUnitFinal") IsNot DBNull.Value Then
                        .VlUnitFinal = odrLeitor("VlUnitFinal")
                    Else
                        .VlUnitFinal = 0
                    End If

                    If odrLeitor("VlDespesa") IsNot DBNull.Value Then
                        .VlDespesa = odrLeitor("VlDespesa")
                    Else
                        .VlDespesa = 0
                    End If

                    If odrLeitor("VlCustoFina") IsNot DBNull.Value Then
                        .VlCustoFina = odrLeitor("VlCustoFina")
                    Else
                        .VlCustoFina = 0
                    End If

                    If odrLeitor("VlPrecoProposto") IsNot DBNull.Value Then
                        .VlPrecoProposto = odrLeitor("VlPrecoProposto")
                    Else
                        .VlPrecoProposto = 0
                    End If

                    If odrLeitor("TxMargem") IsNot DBNull.Value Then
                        .TxMargem = odrLeitor("TxMargem")
                    Else
                        .TxMargem = 0
                    End If

                    If odrLeitor("VlPreco") IsNot DBNull.Value Then
                        .VlPreco = odrLeitor("VlPreco")
                    Else
                        .VlPreco = 0
                    End If

                    If odrLeitor("TxMargemAtual") IsNot DBNull.Value Then
                        .TxMargemAtual = odrLeitor("TxMargemAtual")
                    Else
                        .TxMargemAtual = 0
                    End If
                End With
                oNotaEntradaBPLst.Add(oPrecoNotaEntradaVO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()

            If odrLeitor IsNot Nothing Then
                odrLeitor.Close()
            End If
        End Try

        Return oNotaEntradaBPLst
    End Function

#End Region

End Class
