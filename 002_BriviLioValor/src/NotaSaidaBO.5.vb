' Loads the items of an outgoing note into ItemNotaSaidaBO objects, exposes three text properties,
' and checks the note's rules before it is saved. _obterItens gets an item DAL from FabricaDeDados
' and asks it for the rows matching this note's CdPessoaUsuaria, CdTipoNF and NoNota. It copies
' each column into a new item, using a default wherever the column holds DBNull, and closes the
' reader in every outcome. _validar runs every rule, collects each failure in a list and throws
' one ErroValidacaoException at the end, so a caller sees all broken rules together. While
' IcSincronizando is set, no rule is checked.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Partial Public Class NotaSaidaBO

#Region " Atributos "

#End Region

#Region "Métodos Públicos Gerados.........:"

    ''' <summary>
    ''' Builds the item list for the note currently loaded in this object, so its key properties
    ''' must be filled before the call; each item shares this note's BDados.
    ''' </summary>
    Friend Function _obterItens() As List(Of ItemNotaSaidaBO)

        ' The DAL comes from the factory rather than being created here, so the concrete data
        ' access class is chosen outside this code.
        Dim itemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL()

        Dim reader As DbDataReader = Nothing
        Dim lista As New List(Of ItemNotaSaidaBO)

        Try

            ' The note key comes from this object's own properties; the three remaining filter
            ' arguments are passed as zero.
            reader = itemNotaSaidaDAL._consultar(Me.BDados, CdPessoaUsuaria, CdTipoNF, 0, NoNota, 0, 0)

            ' Each Read moves to the next row; when the query returns no rows the loop body never
            ' runs and an empty list is returned.
            While reader.Read

                Dim itemNotaSaidaBO As New ItemNotaSaidaBO(Me.BDados)

                With itemNotaSaidaBO

                    ' Every column goes through the same DBNull test. Codes and numbers fall back
                    ' to zero, text falls back to String.Empty, amounts and rates fall back to
                    ' CDec(0), and the flag falls back to False. For example, a row with a NULL
                    ' Cd_Abastecimento yields an item whose CdAbastecimento is 0.
                    If Not reader("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        ' The reader returns an Object that is converted implicitly to the
                        ' property's type; a value that cannot be converted raises an exception,
                        ' which leaves the loop and reaches the Catch.
                        .CdPessoaUsuaria = reader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = CInt(0)
                    End If

                    If Not reader("Cd_TipoNF") Is System.DBNull.Value Then
                        .CdTipoNF = reader("Cd_TipoNF")
                    Else
                        .CdTipoNF = CInt(0)
                    End If

                    If Not reader("No_Item") Is System.DBNull.Value Then
                        .NoItem = reader("No_Item")
                    Else
                        .NoItem = CInt(0)
                    End If

                    If Not reader("No_Nota") Is System.DBNull.Value Then
                        .NoNota = reader("No_Nota")
                    Else
                        .NoNota = CInt(0)
                    End If

                    If Not reader("Cd_Abastecimento") Is System.DBNull.Value Then
                        .CdAbastecimento = reader("Cd_Abastecimento")
                    Else
                        .CdAbastecimento = CInt(0)
                    End If

                    If Not reader("Cd_CfopItem") Is System.DBNull.Value Then
                        .CdCfopItem = reader("Cd_CfopItem")
                    Else
                        .CdCfopItem = String.Empty
                    End If

                    If Not reader("Cd_CompCFOP") Is System.DBNull.Value Then
                        .CdCompCFOP = reader("Cd_CompCFOP")
                    Else
                        .CdCompCFOP = String.Empty
                    End If

                    If Not reader("Cd_Kardex") Is System.DBNull.Value Then
                        .CdKardex = reader("Cd_Kardex")
                    Else
                        .CdKardex = CInt(0)
                    End If

                    If Not reader("Cd_Produto") Is System.DBNull.Value Then
                        .CdProduto = reader("Cd_Produto")
                    Else
                        .CdProduto = CInt(0)
                    End If

                    ' Ic_Sincronizado defaults to False when the column is NULL, so the item is
                    ' then treated as not synchronised.
                    If Not reader("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = reader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not reader("No_ChecksumPAF") Is System.DBNull.Value Then
                        .NoChecksumPAF = reader("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = CInt(0)
                    End If

                    If Not reader("No_CstPisCofins") Is System.DBNull.Value Then
                        .NoCstPisCofins = reader("No_CstPisCofins")
                    Else
                        .NoCstPisCofins = CInt(0)
                    End If

                    If Not reader("No_NaturezaReceita") Is System.DBNull.Value Then
                        .NoNaturezaReceita = reader("No_NaturezaReceita")
                    Else
                        .NoNaturezaReceita = CInt(0)
                    End If

                    If Not reader("No_SitTributaria") Is System.DBNull.Value Then
                        .NoSitTributaria = reader("No_SitTributaria")
                    Else
                        .NoSitTributaria = String.Empty
                    End If

                    If Not reader("No_TribIcms") Is System.DBNull.Value Then
                        .NoTribIcms = reader("No_TribIcms")
                    Else
                        .NoTribIcms = String.Empty
                    End If

                    ' Quantities, rates and money values are set to a Decimal zero rather than an
                    ' Integer zero, which keeps the default in the same numeric type as the stored
                    ' value.
                    If Not reader("Qt_Unidade") Is System.DBNull.Value Then
                        .QtUnidade = reader("Qt_Unidade")
                    Else
                        .QtUnidade = CDec(0)
                    End If

                    If Not reader("Tx_BaseCalculo") Is System.DBNull.Value Then
                        .TxBaseCalculo = reader("Tx_BaseCalculo")
                    Else
                        .TxBaseCalculo = CDec(0)
                    End If

                    If Not reader("Tx_Icms") Is System.DBNull.Value Then
                        .TxIcms = reader("Tx_Icms")
                    Else
                        .TxIcms = CDec(0)
                    End If

                    If Not reader("Tx_IPIItem") Is System.DBNull.Value Then
                        .TxIPIItem = reader("Tx_IPIItem")
                    Else
                        .TxIPIItem = CDec(0)
                    End If

                    If Not reader("Vl_AcrescimoItem") Is System.DBNull.Value Then
                        .VlAcrescimoItem = reader("Vl_AcrescimoItem")
                    Else
                        .VlAcrescimoItem = CDec(0)
                    End If

                    If Not reader("Vl_BaseCalculoIcmsStAnterior") Is System.DBNull.Value Then
                        .VlBaseCalculoIcmsStAnterior = reader("Vl_BaseCalculoIcmsStAnterior")
                    Else
                        .VlBaseCalculoIcmsStAnterior = CDec(0)
                    End If

                    If Not reader("Vl_BCCofins") Is System.DBNull.Value Then
                        .VlBCCofins = reader("Vl_BCCofins")
                    Else
                        .VlBCCofins = CDec(0)
                    End If

                    If Not reader("Vl_BCIcmsItem") Is System.DBNull.Value Then
                        .VlBCIcmsItem = reader("Vl_BCIcmsItem")
                    Else
                        .VlBCIcmsItem = CDec(0)
                    End If

                    If Not reader("Vl_BCIcmsSTItem") Is System.DBNull.Value Then
                        .VlBCIcmsSTItem = reader("Vl_BCIcmsSTItem")
                    Else
                        .VlBCIcmsSTItem = CDec(0)
                    End If

                    If Not reader("Vl_BCPis") Is System.DBNull.Value Then
                        .VlBCPis = reader("Vl_BCPis")
                    Else
                        .VlBCPis = CDec(0)
                    End If

                    If Not reader("Vl_DescontoItem") Is System.DBNull.Value Then
                        .VlDescontoItem = reader("Vl_DescontoItem")
                    Else
                        .VlDescontoItem = CDec(0)
                    End If

                    If Not reader("Vl_IcmsItem") Is System.DBNull.Value Then
                        .VlIcmsItem = reader("Vl_IcmsItem")
                    Else
                        .VlIcmsItem = CDec(0)
                    End If

                    If Not reader("Vl_IcmsStAnterior") Is System.DBNull.Value Then
                        .VlIcmsStAnterior = reader("Vl_IcmsStAnterior")
                    Else
                        .VlIcmsStAnterior = CDec(0)
                    End If

                    If Not reader("Vl_IcmsSTItem") Is System.DBNull.Value Then
                        .VlIcmsSTItem = reader("Vl_IcmsSTItem")
                    Else
                        .VlIcmsSTItem = CDec(0)
                    End If

                    If Not reader("Vl_IPIItem") Is System.DBNull.Value Then
                        .VlIPIItem = reader("Vl_IPIItem")
                    Else
                        .VlIPIItem = CDec(0)
                    End If

                    If Not reader("Vl_OutrasDespesasItem") Is System.DBNull.Value Then
                        .VlOutrasDespesasItem = reader("Vl_OutrasDespesasItem")
                    Else
                        .VlOutrasDespesasItem = CDec(0)
                    End If

                    If Not reader("Vl_UnitTabela") Is System.DBNull.Value Then
                        .VlUnitTabela = reader("Vl_UnitTabela")
                    Else
                        .VlUnitTabela = CDec(0)
                    End If

                    If Not reader("Vl_UnitVenda") Is System.DBNull.Value Then
                        .VlUnitVenda = reader("Vl_UnitVenda")
                    Else
                        .VlUnitVenda = CDec(0)
                    End If

                    ' Product name, unit and fiscal classification are read from the same row, so
                    ' the DAL's query must return these column names; the indexer throws if a name
                    ' is absent from the result.
                    If Not reader("Nm_Produto") Is System.DBNull.Value Then
                        .NmProduto = reader("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not reader("Cd_Unidade") Is System.DBNull.Value Then
                        .CdUnidade = reader("Cd_Unidade")
                    Else
                        .CdUnidade = String.Empty
                    End If

                    If Not reader("Ds_ClassificacaoFiscal") Is System.DBNull.Value Then
                        .DsClassificacaoFiscal = reader("Ds_ClassificacaoFiscal")
                    Else
                        .DsClassificacaoFiscal = String.Empty
                    End If

                    If Not reader("No_CstSaida") Is System.DBNull.Value Then
                        .NoCstSaida = reader("No_CstSaida")
                    Else
                        .NoCstSaida = String.Empty
                    End If

                    If Not reader("Vl_BaseCalculoPIS") Is System.DBNull.Value Then
                        .VlBaseCalculoPIS = reader("Vl_BaseCalculoPIS")
                    Else
                        .VlBaseCalculoPIS = String.Empty
                    End If

                    If Not reader("Tx_AliquotaPIS") Is System.DBNull.Value Then
                        .TxAliquotaPIS = reader("Tx_AliquotaPIS")
                    Else
                        .TxAliquotaPIS = String.Empty
                    End If

                    If Not reader("Vl_PIS") Is System.DBNull.Value Then
                        .VlPIS = reader("Vl_PIS")
                    Else
                        .VlPIS = String.Empty
                    End If

                    If Not reader("Vl_BaseCalculoCofins") Is System.DBNull.Value Then
                        .VlBaseCalculoCofins = reader("Vl_BaseCalculoCofins")
                    Else
                        .VlBaseCalculoCofins = String.Empty
                    End If

                    If Not reader("Tx_AliquotaCofins") Is System.DBNull.Value Then
                        .TxAliquotaCofins = reader("Tx_AliquotaCofins")
                    Else
                        .TxAliquotaCofins = String.Empty
                    End If

                    If Not reader("Vl_Cofins") Is System.DBNull.Value Then
                        .VlCofins = reader("Vl_Cofins")
                    Else
                        .VlCofins = String.Empty
                    End If
                End With

                ' An item is added only after all of its columns are read, so a failure partway
                ' through a row never leaves a half-filled item in the list.
                lista.Add(itemNotaSaidaBO)

            End While

        Catch ex As Exception

            ' Any failure goes to the caller, and no partial list is returned; the Finally block
            ' still runs first.
            Throw ex

        Finally

            ' The reader is still Nothing if _consultar itself failed, so the test prevents a
            ' second exception while cleaning up.
            If Not reader Is Nothing Then
                reader.Close()
            End If

        End Try

        ' The list is never Nothing: with no matching rows it is empty.
        Return lista

    End Function

    ''' <summary>
    ''' Unlike the next two properties, setting this one does not raise _icFoiAtualizado, so a
    ''' change here alone does not mark the note as changed.
    ''' </summary>
    Public Property DsJustificativa() As String
        Get
            Return Me._dsJustificativa
        End Get
        Set(value As String)
            Me._dsJustificativa = value
        End Set
    End Property

    Public Property DsChaveNfeOrigem() As String
        Get
            Return Me._dsChaveNfeOrigem
        End Get
        Set(value As String)

            ' Assigning the value already held is ignored, so the change flag is raised only by a
            ' real change. Because VB's = treats Nothing and an empty string as equal, replacing
            ' Nothing with "" does not raise the flag either.
            If Me._dsChaveNfeOrigem = value Then
                Return
            End If

            Me._dsChaveNfeOrigem = value

            ' Raising _icFoiAtualizado records that the note has unsaved changes.
            Me._icFoiAtualizado = True

        End Set
    End Property

    Public Property DsMotivoRejeicao() As String
        Get
            Return Me._dsMotivoRejeicao
        End Get
        Set(value As String)
            ' Uses the same guard as DsChaveNfeOrigem: the same value, or Nothing against "",
            ' leaves both the field and the flag unchanged.
            If Me._dsMotivoRejeicao = value Then
                Return
            End If
            _dsMotivoRejeicao = value

            _icFoiAtualizado = True
        End Set
    End Property

#End Region

#Region " Métodos de BusinessObject ................................: "

    ''' <summary>
    ''' Método responsável por validar a entidade, 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub _validar()

        ' This DAL is needed only to read the stored checksum for the concurrency check below.
        Dim DalNotaSaida As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()
        ' Errors are collected here instead of being thrown one at a time; existeErro decides at
        ' the end whether the list is thrown.
        Dim erroValidacaoVOList As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False

        ' While synchronising, the method returns before any rule, so even a note with missing key
        ' fields passes.
        If Me.IcSincronizando Then
            Exit Sub
        End If

        ' Applies only when an existing note is being edited. The checksum now stored for the same
        ' key is compared with the NoCheckSum held in this object. If they differ, for example 5
        ' loaded but 6 stored, the edit is rejected and a new search is required.
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then

            If Not DalNotaSaida._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.NoNota) = Me.NoCheckSum Then
                erroValidacaoVOList.Add(New ExceptionValidacaoVO("NoNota", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If

        End If

        ' Each required key field is checked on its own. A note with CdTipoNF 0 and NoNota 0
        ' therefore gets two entries in the list, not one.
        If Me.CdPessoaUsuaria = 0 Then
            erroValidacaoVOList.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria na NotaSaida"))
            existeErro = True
        End If

        If Me.CdTipoNF = 0 Then
            erroValidacaoVOList.Add(New ExceptionValidacaoVO("CdTipoNF", "Obrigatório CdTipoNF na NotaSaida"))
            existeErro = True
        End If

        If Me.NoNota = 0 Then
            erroValidacaoVOList.Add(New ExceptionValidacaoVO("NoNota", "Obrigatório NoNota na NotaSaida"))
            existeErro = True
        End If


        If Me.CdSequencialNota = 0 Then
            erroValidacaoVOList.Add(New ExceptionValidacaoVO("CdSequencialNota", "Obrigatório CdSequencialNota na NotaSaida"))
            existeErro = True
        End If

        ' Comparing with Nothing tests for the default Date value, so an emission date that was
        ' never set is reported as missing.
        If Me.dtEmissao = Nothing Then
            erroValidacaoVOList.Add(New ExceptionValidacaoVO("DtEmissao", "Obrigatório DtEmissao na NotaSaida"))
            existeErro = True
        End If

        If Me.HrEmissao = String.Empty Then
            erroValidacaoVOList.Add(New ExceptionValidacaoVO("HrEmissao", "Obrigatório HrEmissao na NotaSaida"))
            existeErro = True
        End If

        ' A CdOperacao equal to its type's default counts as missing. Operation codes 96 and 97
        ' add two more rules: the recipient CdPessoa must equal the context's CdPessoaUsuaria, and
        ' DsMesAnoReferencia must be filled.
        If Me.CdOperacao = Nothing Then
            erroValidacaoVOList.Add(New ExceptionValidacaoVO("CdOperacao", "Obrigatório"))
            existeErro = True
        ElseIf Me.CdOperacao = 96 OrElse Me.CdOperacao = 97 Then
            If Not Me.CdPessoa = Contexto.CdPessoaUsuaria Then
                erroValidacaoVOList.Add(New ExceptionValidacaoVO("CdPessoa", "Quando a operação for Ressarcimento Ou complementar De ICMS o destinatario tem que ser igual ao emitente"))
                existeErro = True
            End If
            If Me.DsMesAnoReferencia = String.Empty Then
                erroValidacaoVOList.Add(New ExceptionValidacaoVO("DsMesAnoReferencia", "Obrigatório"))
                existeErro = True
            End If

        End If

        ' The threshold depends on the user company's UF code: code 14 uses the MinasGerais
        ' constant, and any other code uses the OutrosEstados constant. The test is strictly
        ' greater than, so an NFCe whose VlTotal equals the threshold passes without a client,
        ' while one cent more with CdPessoa 0 fails.
        If Contexto.EmpresaUsuariaBO._obterPessoa(False).CdUF = 14 Then
            If Me.CdTipoNF = Enumerador.TipoNF.NFCeEmissaoPropria AndAlso Me.VlTotal > Constante.VlMinimoParaNaoIdentificarClienteNFCeEmMinasGerais AndAlso Me.CdPessoa = 0 Then
                erroValidacaoVOList.Add(New ExceptionValidacaoVO("NoNota", "É obrigatório informar o Cliente se o total da venda for maior que R$ " & Constante.VlMinimoParaNaoIdentificarClienteNFCeEmMinasGerais))
                existeErro = True
            End If
        Else
            If Me.CdTipoNF = Enumerador.TipoNF.NFCeEmissaoPropria AndAlso Me.VlTotal > Constante.VlMinimoParaNaoIdentificarClienteNFCeOutrosEstados AndAlso Me.CdPessoa = 0 Then
                erroValidacaoVOList.Add(New ExceptionValidacaoVO("NoNota", "É obrigatório informar o Cliente se o total da venda for maior que R$ " & Constante.VlMinimoParaNaoIdentificarClienteNFCeOutrosEstados))
                existeErro = True
            End If
        End If

        ' No sale type means no rule here. Sale type 12 requires both vehicle and client, but only
        ' when an existing note is being edited, so a new note of that type is not checked.
        If Me.CdTipoVenda = Nothing Then
        ElseIf Me.CdTipoVenda = 12 Then
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
                If Me.CdVeiculo = String.Empty OrElse Me.CdPessoa = 0 Then
                    erroValidacaoVOList.Add(New ExceptionValidacaoVO("InformacaoAdicionalButton", "É obrigatório informar o Veiculo e Cliente quando o tipo venda for 'A CREDITO C/PLACA'"))
                    existeErro = True
                End If
            End If
        End If

        ' An NFCe must always name a cash register; zero is rejected whatever the other fields
        ' hold.
        If Me.CdTipoNF = Enumerador.TipoNF.NFCeEmissaoPropria AndAlso Me.CdCaixa = 0 Then
            erroValidacaoVOList.Add(New ExceptionValidacaoVO("NoNota", "Na NotaSaida quando for do tipo Nfce o caixa não pode ser zero"))
            existeErro = True
        End If

        ' An empty key is accepted. A filled key must have exactly 44 characters, so for example a
        ' 43-character key is reported.
        If (Not Me.DsChaveNfe = String.Empty) AndAlso (Not Me.DsChaveNfe.Length = 44) Then
            erroValidacaoVOList.Add(New ExceptionValidacaoVO("DsChaveNfe", "A chave da não pode ter um tanho diferente de 44"))
            existeErro = True
        End If

        ' The origin key follows the same rule: it may be empty, or else it must be exactly 44
        ' characters long.
        If (Not Me.DsChaveNfeOrigem = String.Empty) AndAlso (Not Me.DsChaveNfeOrigem.Length = 44) Then
            erroValidacaoVOList.Add(New ExceptionValidacaoVO("DsChaveNfeOrigem", "A chave da não pode ter um tanho diferente de 44"))
            existeErro = True
        End If

        ' The register state is checked only for an NFCe with a register above zero, so a zero
        ' register is reported once, by the earlier rule. XML imports and notes being edited
        ' inside the register screen skip this check.
        If Me.CdTipoNF = Enumerador.TipoNF.NFCeEmissaoPropria AndAlso Me.CdCaixa > 0 AndAlso Not Me.IcImportacaoXML AndAlso Not Me.IcEstaSendoEditadoNoCaixa Then
            Dim CaixaBO As New CaixaBO(BDados)

            With CaixaBO

                ' A result equal to Nothing, meaning the default of the returned type, is taken to
                ' mean the register is not open, and the note is reported as no longer editable.
                If (._verificaSeCaixaEstaAberto(BDados, CdPessoaUsuaria, CdCaixa) = Nothing) Then
                    erroValidacaoVOList.Add(New ExceptionValidacaoVO("NoNota", "O caixa : " & Me.CdCaixa.ToString & " está diferente de aberto 'Alteração não é mas permitido'"))
                    existeErro = True
                End If

            End With

        End If

        ' Only one exception is thrown, and it carries every collected error. Its message includes
        ' NoNota, and no inner exception is given.
        If existeErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Nota Saida {0}", Me.NoNota.ToString), Nothing, erroValidacaoVOList)
        End If

    End Sub

#End Region

End Class
