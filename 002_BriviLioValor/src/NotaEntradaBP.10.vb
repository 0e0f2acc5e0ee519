' Loads, saves and deletes account-payable, ICMS entry-register and unloading (Descarga) records
' as business objects. Reads go through DAL objects obtained from FabricaDeDados, which return a
' DbDataReader. Each row is copied column by column into a business object built on the class's
' shared BDados: DBNull becomes Nothing, or String.Empty for text, and the reader is closed in a
' Finally block. Saves and deletes are handed to the business objects' own _salvar, _consultar and
' _excluir methods. The single-record lookups reject missing keys before any DAL object is built
' and return Nothing when no row matches, while the list query returns an empty list.
Imports BriviLio.Valor.Controlador

Partial Public Class NotaEntradaBP

    ''' <summary>
    ''' Looks up one account payable by five key values and returns it as a
    ''' ContaAPagarDeNotaEntradaBO, or Nothing when the reader yields no row. Zero cannot act as a
    ''' wildcard here: a call with CdTipoNF = 0, for example, throws before the factory is touched.
    ''' Only the first row is read, and any further rows from the query are ignored.
    ''' </summary>
    Friend Function _obterContaAPagarDeNotaEntrada(ByVal CdPessoaUsuaria As Integer, _
                                                 ByVal CdFornecedor As Integer, _
                                                 ByVal CdTipoNF As Byte, _
                                                 ByVal NoContasAPagar As Integer,
                                                 ByVal NoNota As Integer) As ContaAPagarDeNotaEntradaBO
        ' The guards run in this order: user, supplier, note type, account number, note number.
        ' The first zero decides the message, so with both CdFornecedor and NoNota at zero only
        ' the CdFornecedor message is raised. Every guard throws a plain System.Exception, so
        ' callers can tell the cases apart only by the message text.
        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ContaAPagarDeNotaEntrada, não foi informado o código CdPessoaUsuaria para pesquisa")
        End If
        If CdFornecedor = 0 Then
            Throw New Exception("Erro na consulta da ContaAPagarDeNotaEntrada, não foi informado o código CdFornecedor para pesquisa")
        End If
        If CdTipoNF = 0 Then
            Throw New Exception("Erro na consulta da ContaAPagarDeNotaEntrada, não foi informado o código CdTipoNF para pesquisa")
        End If

        If NoContasAPagar = 0 Then
            Throw New Exception("Erro na consulta da ContaAPagarDeNotaEntrada, não foi informado o código NoContasAPagar para pesquisa")
        End If
        If NoNota = 0 Then
            Throw New Exception("Erro na consulta da ContaAPagarDeNotaEntrada, não foi informado o código NoNota para pesquisa")
        End If
        ' A DAL instance is requested from FabricaDeDados on every call. resultado starts as
        ' Nothing so the Finally block can tell whether a reader was ever obtained.
        Dim contaAPagarDeNotaEntradaDAL As IContaAPagarDeNotaEntradaDAL = FabricaDeDados.FabricarContaAPagarDeNotaEntradaDAL()
        Dim resultado As System.Data.Common.DbDataReader = Nothing
        Dim contaAPagarDeNotaEntradaBO As ContaAPagarDeNotaEntradaBO = Nothing
        Try
            ' The DAL takes the supplier before the user, unlike this method's own parameter
            ' order. Both are Integer, so swapping them on either side would still compile and
            ' would only show up as wrong or missing rows.
            resultado = contaAPagarDeNotaEntradaDAL._obter(BDados, CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoContasAPagar, NoNota)
            ' Read is called once. True fills a new object; false leaves
            ' contaAPagarDeNotaEntradaBO as Nothing, and that is what the caller receives.
            If resultado.Read() Then
                ' The new object gets the same BDados that served the query, so any later save or
                ' delete on it uses that connection context.
                contaAPagarDeNotaEntradaBO = New ContaAPagarDeNotaEntradaBO(BDados)
                With contaAPagarDeNotaEntradaBO
                    ' Every column follows one pattern: a DBNull test, then CInt, CByte, CBool,
                    ' CDate, CDec or CStr. Null numeric, date and boolean columns get Nothing,
                    ' which a plain value-typed property turns into 0, False or the minimum date.
                    ' Null text columns get String.Empty instead.
                    If resultado("Cd_Fornecedor") IsNot DBNull.Value Then
                        .CdFornecedor = CInt(resultado("Cd_Fornecedor"))
                    Else
                        .CdFornecedor = Nothing
                    End If
                    If resultado("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(resultado("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    ' CByte throws OverflowException for anything outside 0 to 255, so a larger
                    ' stored note type stops the whole read instead of being truncated.
                    If resultado("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = CByte(resultado("Cd_TipoNF"))
                    Else
                        .CdTipoNF = Nothing
                    End If
                    If resultado("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(resultado("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If resultado("No_Nota") IsNot DBNull.Value Then
                        .NoNota = CInt(resultado("No_Nota"))
                    Else
                        .NoNota = Nothing
                    End If
                    If resultado("Cd_BancoContaAPagar") IsNot DBNull.Value Then
                        .CdBancoContaAPagar = CInt(resultado("Cd_BancoContaAPagar"))
                    Else
                        .CdBancoContaAPagar = Nothing
                    End If
                    If resultado("Cd_FPag") IsNot DBNull.Value Then
                        .CdFPag = CByte(resultado("Cd_FPag"))
                    Else
                        .CdFPag = Nothing
                    End If
                    If resultado("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = CInt(resultado("Cd_Pessoa"))
                    Else
                        .CdPessoa = Nothing
                    End If
                    If resultado("Cd_TipoContaAPagar") IsNot DBNull.Value Then
                        .CdTipoContaAPagar = CInt(resultado("Cd_TipoContaAPagar"))
                    Else
                        .CdTipoContaAPagar = Nothing
                    End If
                    If resultado("Dt_Lancamento") IsNot DBNull.Value Then
                        .DtLancamento = CDate(resultado("Dt_Lancamento"))
                    Else
                        .DtLancamento = Nothing
                    End If
                    If resultado("Dt_Vencimento") IsNot DBNull.Value Then
                        .DtVencimento = CDate(resultado("Dt_Vencimento"))
                    Else
                        .DtVencimento = Nothing
                    End If
                    If resultado("Ic_LancamentoFeitoPeloSistema") IsNot DBNull.Value Then
                        .IcLancamentoFeitoPeloSistema = CBool(resultado("Ic_LancamentoFeitoPeloSistema"))
                    Else
                        .IcLancamentoFeitoPeloSistema = Nothing
                    End If
                    If resultado("Id_DocumentoFornecedor") IsNot DBNull.Value Then
                        ' Text properties are never left as Nothing. A null column becomes
                        ' String.Empty, so callers can check the length without testing for
                        ' Nothing first.
                        .IdDocumentoFornecedor = CStr(resultado("Id_DocumentoFornecedor"))
                    Else
                        .IdDocumentoFornecedor = String.Empty
                    End If
                    If resultado("No_CodigoBarras") IsNot DBNull.Value Then
                        .NoCodigoBarras = CStr(resultado("No_CodigoBarras"))
                    Else
                        .NoCodigoBarras = String.Empty
                    End If
                    ' The account number and the other key fields are read back from the row
                    ' rather than copied from the parameters, so the object carries what the
                    ' database returned.
                    If resultado("No_ContasAPagar") IsNot DBNull.Value Then
                        .NoContasAPagar = CInt(resultado("No_ContasAPagar"))
                    Else
                        .NoContasAPagar = Nothing
                    End If
                    If resultado("No_SeqDespesa") IsNot DBNull.Value Then
                        .NoSeqDespesa = CInt(resultado("No_SeqDespesa"))
                    Else
                        .NoSeqDespesa = Nothing
                    End If
                    If resultado("No_Situacao") IsNot DBNull.Value Then
                        .NoSituacao = CByte(resultado("No_Situacao"))
                    Else
                        .NoSituacao = Nothing
                    End If
                    If resultado("Qt_DiasProtesto") IsNot DBNull.Value Then
                        .QtDiasProtesto = CByte(resultado("Qt_DiasProtesto"))
                    Else
                        .QtDiasProtesto = Nothing
                    End If
                    If resultado("Vl_Acrescimo") IsNot DBNull.Value Then
                        .VlAcrescimo = CDec(resultado("Vl_Acrescimo"))
                    Else
                        .VlAcrescimo = Nothing
                    End If
                    If resultado("Vl_Debito") IsNot DBNull.Value Then
                        .VlDebito = CDec(resultado("Vl_Debito"))
                    Else
                        .VlDebito = Nothing
                    End If
                    If resultado("Vl_Descontos") IsNot DBNull.Value Then
                        .VlDescontos = CDec(resultado("Vl_Descontos"))
                    Else
                        .VlDescontos = Nothing
                    End If
                    If resultado("Vl_MoraDiaria") IsNot DBNull.Value Then
                        .VlMoraDiaria = CDec(resultado("Vl_MoraDiaria"))
                    Else
                        .VlMoraDiaria = Nothing
                    End If
                    If resultado("Vl_MoraMulta") IsNot DBNull.Value Then
                        .VlMoraMulta = CDec(resultado("Vl_MoraMulta"))
                    Else
                        .VlMoraMulta = Nothing
                    End If
                    If resultado("Vl_Pagamentos") IsNot DBNull.Value Then
                        .VlPagamentos = CDec(resultado("Vl_Pagamentos"))
                    Else
                        .VlPagamentos = Nothing
                    End If
                    If resultado("Vl_SaldoDebito") IsNot DBNull.Value Then
                        .VlSaldoDebito = CDec(resultado("Vl_SaldoDebito"))
                    Else
                        .VlSaldoDebito = Nothing
                    End If
                    If resultado("Nm_Fornecedor") IsNot DBNull.Value Then
                        .NmFornecedor = CStr(resultado("Nm_Fornecedor"))
                    Else
                        .NmFornecedor = String.Empty
                    End If
                    If resultado("Ds_ContaAPagar") IsNot DBNull.Value Then
                        .DsContaAPagar = CStr(resultado("Ds_ContaAPagar"))
                    Else
                        .DsContaAPagar = String.Empty
                    End If
                    ' Unlike its neighbours, this column name has no underscore. The reader's name
                    ' indexer throws IndexOutOfRangeException for an unknown name, so this string
                    ' must match exactly what the query returns.
                    If resultado("DsSituacao") IsNot DBNull.Value Then
                        .DsSituacao = CStr(resultado("DsSituacao"))
                    Else
                        .DsSituacao = String.Empty
                    End If
                    If resultado("Ds_FPag") IsNot DBNull.Value Then
                        .DsFPag = CStr(resultado("Ds_FPag"))
                    Else
                        .DsFPag = String.Empty
                    End If
                    ' NoCheckSum is set to an explicit 0 on null rather than to Nothing; for an
                    ' Integer property the two give the same value.
                    If resultado("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(resultado("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            ' Any failure from the DAL call, from Read or from a conversion goes on to the caller;
            ' the Finally block still runs as the exception leaves the method.
            Throw ex
        Finally
            ' This test matters when _obter itself throws. resultado was then never assigned, and
            ' calling Close on Nothing would replace the original error with a
            ' NullReferenceException.
            If resultado IsNot Nothing Then
                resultado.Close()
            End If
        End Try
        ' Reached only after the reader is closed, and it is Nothing when no row matched.
        Return contaAPagarDeNotaEntradaBO
    End Function

    ''' <summary>
    ''' Saving is handed entirely to the object's own _salvar, using the BDados it was built with.
    ''' The same reference is returned, so the caller can keep using the instance it passed in.
    ''' </summary>
    Friend Function _salvarRegistroDeEntradaICMS(ByVal RegistroDeEntradaICMSBO As RegistroDeEntradaICMSBO) As RegistroDeEntradaICMSBO
        With RegistroDeEntradaICMSBO
            ._salvar()
        End With
        Return RegistroDeEntradaICMSBO
    End Function

    ''' <summary>
    ''' Same delegation for deletion. No key is checked here, so what _excluir removes depends only
    ''' on the key properties already set on the object.
    ''' </summary>
    Friend Function _excluirRegistroDeEntradaICMS(ByVal RegistroDeEntradaICMSBO As RegistroDeEntradaICMSBO) As RegistroDeEntradaICMSBO
        With RegistroDeEntradaICMSBO
            ._excluir()
        End With
        Return RegistroDeEntradaICMSBO
    End Function

    ''' <summary>
    ''' Lists the ICMS entry-register rows for a user and entry number. Both parameters are declared
    ''' without a type, so they arrive as Object and reach the DAL unchanged. Unlike the _obter
    ''' lookups, there is no zero check. When no rows match, the result is an empty list, never
    ''' Nothing.
    ''' </summary>
    Friend Function _consultarRegistroDeEntradaICMS(ByVal CdPessoaUsuaria, _
                                                   ByVal NoEntrada) As List(Of RegistroDeEntradaICMSBO)

        ' Called without parentheses, which VB accepts for a parameterless member; this is the
        ' same factory member that _obterRegistroDeEntradaICMS calls with parentheses.
        Dim registroDeEntradaICMSDAL As IRegistroDeEntradaICMSDAL = FabricaDeDados.FabricarRegistroDeEntradaICMSDAL
        Dim resultado As System.Data.Common.DbDataReader = Nothing
        Dim registroDeEntradaICMSLista As New List(Of RegistroDeEntradaICMSBO)()

        Try

            ' Only the third and ninth arguments come from the caller. The other seven are fixed:
            ' six zeros, and Nothing in the eighth position. The call is purely positional, so
            ' adding or reordering a parameter in the DAL's _consultar would silently shift these
            ' values into other filters.
            resultado = registroDeEntradaICMSDAL._consultar(BDados, _
                                                           0, _
                                                           0, _
                                                           CdPessoaUsuaria, _
                                                           0, _
                                                           0, _
                                                           0, _
                                                           0, _
                                                           Nothing, _
                                                           NoEntrada)
            ' Each row gets its own new RegistroDeEntradaICMSBO on the shared BDados, so the list
            ' holds independent objects. This mapping matches the one in
            ' _obterRegistroDeEntradaICMS line for line, and a column added to one must be added
            ' to the other for both results to match.
            While (resultado.Read())
                Dim registroDeEntradaICMSBO As New RegistroDeEntradaICMSBO(BDados)
                With registroDeEntradaICMSBO
                    If resultado("Cd_Cfop") IsNot DBNull.Value Then
                        .CdCfop = CInt(resultado("Cd_Cfop"))
                    Else
                        .CdCfop = Nothing
                    End If
                    If resultado("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = CInt(resultado("Cd_Pessoa"))
                    Else
                        .CdPessoa = Nothing
                    End If
                    If resultado("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(resultado("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If resultado("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = CByte(resultado("Cd_TipoNF"))
                    Else
                        .CdTipoNF = Nothing
                    End If
                    If resultado("Ds_ObservacaoUsuario") IsNot DBNull.Value Then
                        .DsObservacaoUsuario = CStr(resultado("Ds_ObservacaoUsuario"))
                    Else
                        .DsObservacaoUsuario = String.Empty
                    End If
                    If resultado("Dt_Escrituracao") IsNot DBNull.Value Then
                        .DtEscrituracao = CDate(resultado("Dt_Escrituracao"))
                    Else
                        .DtEscrituracao = Nothing
                    End If
                    If resultado("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(resultado("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If resultado("No_Ano") IsNot DBNull.Value Then
                        .NoAno = CInt(resultado("No_Ano"))
                    Else
                        .NoAno = Nothing
                    End If
                    If resultado("No_DocumentoFiscal") IsNot DBNull.Value Then
                        .NoDocumentoFiscal = CInt(resultado("No_DocumentoFiscal"))
                    Else
                        .NoDocumentoFiscal = Nothing
                    End If
                    ' NoEntrada is filled from the row even though the caller already supplied it,
                    ' so every item shows the value the database stored.
                    If resultado("No_Entrada") IsNot DBNull.Value Then
                        .NoEntrada = CInt(resultado("No_Entrada"))
                    Else
                        .NoEntrada = Nothing
                    End If
                    If resultado("No_Mes") IsNot DBNull.Value Then
                        .NoMes = CInt(resultado("No_Mes"))
                    Else
                        .NoMes = Nothing
                    End If
                    If resultado("Tx_Icms") IsNot DBNull.Value Then
                        .TxIcms = CDec(resultado("Tx_Icms"))
                    Else
                        .TxIcms = Nothing
                    End If
                    If resultado("Vl_BasCalIcmsNF") IsNot DBNull.Value Then
                        .VlBasCalIcmsNF = CDec(resultado("Vl_BasCalIcmsNF"))
                    Else
                        .VlBasCalIcmsNF = Nothing
                    End If
                    If resultado("Vl_BasCalIcmsSTNF") IsNot DBNull.Value Then
                        .VlBasCalIcmsSTNF = CDec(resultado("Vl_BasCalIcmsSTNF"))
                    Else
                        .VlBasCalIcmsSTNF = Nothing
                    End If
                    If resultado("Vl_BaseCalculoICMS") IsNot DBNull.Value Then
                        .VlBaseCalculoICMS = CDec(resultado("Vl_BaseCalculoICMS"))
                    Else
                        .VlBaseCalculoICMS = Nothing
                    End If
                    If resultado("Vl_Contabil") IsNot DBNull.Value Then
                        .VlContabil = CDec(resultado("Vl_Contabil"))
                    Else
                        .VlContabil = Nothing
                    End If
                    If resultado("Vl_Icms") IsNot DBNull.Value Then
                        .VlIcms = CDec(resultado("Vl_Icms"))
                    Else
                        .VlIcms = Nothing
                    End If
                    If resultado("Vl_IcmsNF") IsNot DBNull.Value Then
                        .VlIcmsNF = CDec(resultado("Vl_IcmsNF"))
                    Else
                        .VlIcmsNF = Nothing
                    End If
                    If resultado("Vl_IcmsSTNF") IsNot DBNull.Value Then
                        .VlIcmsSTNF = CDec(resultado("Vl_IcmsSTNF"))
                    Else
                        .VlIcmsSTNF = Nothing
                    End If
                    If resultado("Vl_IsentasOuNaoTributada") IsNot DBNull.Value Then
                        .VlIsentasOuNaoTributada = CDec(resultado("Vl_IsentasOuNaoTributada"))
                    Else
                        .VlIsentasOuNaoTributada = Nothing
                    End If
                    If resultado("Vl_Outras") IsNot DBNull.Value Then
                        .VlOutras = CDec(resultado("Vl_Outras"))
                    Else
                        .VlOutras = Nothing
                    End If
                    If resultado("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = CStr(resultado("Cd_CgcCpf"))
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If resultado("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = CStr(resultado("Ds_SiglaUF"))
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If resultado("Ds_Especie") IsNot DBNull.Value Then
                        .DsEspecie = CStr(resultado("Ds_Especie"))
                    Else
                        .DsEspecie = String.Empty
                    End If
                    If resultado("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = CDate(resultado("Dt_Emissao"))
                    Else
                        .DtEmissao = Nothing
                    End If
                    If resultado("Ds_SerieSubSerie") IsNot DBNull.Value Then
                        .DsSerieSubSerie = CStr(resultado("Ds_SerieSubSerie"))
                    Else
                        .DsSerieSubSerie = String.Empty
                    End If
                    ' As in the account-payable mapping, the checksum falls back to an explicit 0
                    ' rather than Nothing.
                    If resultado("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(resultado("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' The object is added only after the whole With block succeeds. A conversion
                ' failure partway through a row therefore never puts a half-filled object in the
                ' list; the exception ends the query, and no list is returned at all.
                registroDeEntradaICMSLista.Add(registroDeEntradaICMSBO)
            End While
        Catch ex As Exception
            ' Failures from the query, from Read or from any row's conversion go on to the caller,
            ' and the Finally block below still closes the reader.
            Throw ex
        Finally
            ' Guards against the DAL call throwing before resultado was assigned, which would
            ' otherwise raise a NullReferenceException from Close.
            If resultado IsNot Nothing Then
                resultado.Close()
            End If
        End Try
        ' The list keeps the order in which the reader returned the rows; no sorting is applied
        ' here.
        Return registroDeEntradaICMSLista
    End Function

    ''' <summary>
    ''' Fetches one ICMS entry register by the eight values CdCfop, CdPessoa, CdPessoaUsuaria,
    ''' CdTipoNF, NoAno, NoDocumentoFiscal, NoMes and TxIcms. It returns Nothing when the reader has
    ''' no row, and reads only the first row when there are several.
    ''' </summary>
    Friend Function _obterRegistroDeEntradaICMS(ByVal CdCfop As Integer, _
                                               ByVal CdPessoa As Integer, _
                                               ByVal CdPessoaUsuaria As Integer, _
                                               ByVal CdTipoNF As Byte, _
                                               ByVal NoAno As Integer, _
                                               ByVal NoDocumentoFiscal As Integer, _
                                               ByVal NoMes As Integer, _
                                               ByVal TxIcms As Decimal) As RegistroDeEntradaICMSBO
        ' The seven code and number keys treat zero as missing, and the first zero found decides
        ' the message. For example, NoAno = 0 with NoMes = 0 throws the NoAno message.
        If CdCfop = 0 Then
            Throw New Exception("Erro na consulta da RegistroDeEntradaICMS, não foi informado o código CdCfop para pesquisa")
        End If
        If CdPessoa = 0 Then
            Throw New Exception("Erro na consulta da RegistroDeEntradaICMS, não foi informado o código CdPessoa para pesquisa")
        End If
        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da RegistroDeEntradaICMS, não foi informado o código CdPessoaUsuaria para pesquisa")
        End If
        If CdTipoNF = 0 Then
            Throw New Exception("Erro na consulta da RegistroDeEntradaICMS, não foi informado o código CdTipoNF para  pesquisa")
        End If
        If NoAno = 0 Then
            Throw New Exception("Erro na consulta da RegistroDeEntradaICMS, não foi informado o código NoAno para pesquisa")
        End If
        If NoDocumentoFiscal = 0 Then
            Throw New Exception("Erro na consulta da RegistroDeEntradaICMS, não foi informado o código NoDocumentoFiscal para pesquisa")
        End If
        If NoMes = 0 Then
            Throw New Exception("Erro na consulta da RegistroDeEntradaICMS, não foi informado o código NoMes para pesquisa")
        End If
        ' The rate uses -1 as its missing marker instead of 0. TxIcms = 0 passes this check and is
        ' sent to the DAL as a real value, while exactly -1 throws. Any other negative rate, such
        ' as -2, also passes.
        If TxIcms = -1 Then
            Throw New Exception("Erro na consulta da RegistroDeEntradaICMS, não foi informado o código  TxIcms para pesquisa")
        End If

        ' Each lookup gets its own DAL instance from the factory; nothing is cached between calls.
        Dim registroDeEntradaICMSDAL As IRegistroDeEntradaICMSDAL = FabricaDeDados.FabricarRegistroDeEntradaICMSDAL()
        Dim resultado As System.Data.Common.DbDataReader = Nothing
        Dim registroDeEntradaICMSBO As RegistroDeEntradaICMSBO = Nothing
        Try
            ' After BDados, the arguments follow this method's parameter order exactly. Because
            ' several of them are Integer, a reordering on either side would compile without
            ' complaint.
            resultado = registroDeEntradaICMSDAL._obter(BDados, CdCfop, CdPessoa, CdPessoaUsuaria, CdTipoNF, NoAno, NoDocumentoFiscal, NoMes, TxIcms)
            ' A single Read decides the outcome: false leaves registroDeEntradaICMSBO as Nothing
            ' for the caller.
            If resultado.Read() Then
                registroDeEntradaICMSBO = New RegistroDeEntradaICMSBO(BDados)
                With registroDeEntradaICMSBO
                    ' This is the same mapping as in _consultarRegistroDeEntradaICMS. It includes
                    ' NoEntrada, which is not part of this lookup's key but is still filled from
                    ' the row.
                    If resultado("Cd_Cfop") IsNot DBNull.Value Then
                        .CdCfop = CInt(resultado("Cd_Cfop"))
                    Else
                        .CdCfop = Nothing
                    End If
                    If resultado("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = CInt(resultado("Cd_Pessoa"))
                    Else
                        .CdPessoa = Nothing
                    End If
                    If resultado("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(resultado("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If resultado("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = CByte(resultado("Cd_TipoNF"))
                    Else
                        .CdTipoNF = Nothing
                    End If
                    If resultado("Ds_ObservacaoUsuario") IsNot DBNull.Value Then
                        .DsObservacaoUsuario = CStr(resultado("Ds_ObservacaoUsuario"))
                    Else
                        .DsObservacaoUsuario = String.Empty
                    End If
                    If resultado("Dt_Escrituracao") IsNot DBNull.Value Then
                        .DtEscrituracao = CDate(resultado("Dt_Escrituracao"))
                    Else
                        .DtEscrituracao = Nothing
                    End If
                    If resultado("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(resultado("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If resultado("No_Ano") IsNot DBNull.Value Then
                        .NoAno = CInt(resultado("No_Ano"))
                    Else
                        .NoAno = Nothing
                    End If
                    If resultado("No_DocumentoFiscal") IsNot DBNull.Value Then
                        .NoDocumentoFiscal = CInt(resultado("No_DocumentoFiscal"))
                    Else
                        .NoDocumentoFiscal = Nothing
                    End If
                    If resultado("No_Entrada") IsNot DBNull.Value Then
                        .NoEntrada = CInt(resultado("No_Entrada"))
                    Else
                        .NoEntrada = Nothing
                    End If
                    If resultado("No_Mes") IsNot DBNull.Value Then
                        .NoMes = CInt(resultado("No_Mes"))
                    Else
                        .NoMes = Nothing
                    End If
                    ' Tx_Icms is read back with CDec, so the returned rate is the stored value
                    ' rather than the one passed in.
                    If resultado("Tx_Icms") IsNot DBNull.Value Then
                        .TxIcms = CDec(resultado("Tx_Icms"))
                    Else
                        .TxIcms = Nothing
                    End If
                    If resultado("Vl_BasCalIcmsNF") IsNot DBNull.Value Then
                        .VlBasCalIcmsNF = CDec(resultado("Vl_BasCalIcmsNF"))
                    Else
                        .VlBasCalIcmsNF = Nothing
                    End If
                    If resultado("Vl_BasCalIcmsSTNF") IsNot DBNull.Value Then
                        .VlBasCalIcmsSTNF = CDec(resultado("Vl_BasCalIcmsSTNF"))
                    Else
                        .VlBasCalIcmsSTNF = Nothing
                    End If
                    If resultado("Vl_BaseCalculoICMS") IsNot DBNull.Value Then
                        .VlBaseCalculoICMS = CDec(resultado("Vl_BaseCalculoICMS"))
                    Else
                        .VlBaseCalculoICMS = Nothing
                    End If
                    If resultado("Vl_Contabil") IsNot DBNull.Value Then
                        .VlContabil = CDec(resultado("Vl_Contabil"))
                    Else
                        .VlContabil = Nothing
                    End If
                    If resultado("Vl_Icms") IsNot DBNull.Value Then
                        .VlIcms = CDec(resultado("Vl_Icms"))
                    Else
                        .VlIcms = Nothing
                    End If
                    If resultado("Vl_IcmsNF") IsNot DBNull.Value Then
                        .VlIcmsNF = CDec(resultado("Vl_IcmsNF"))
                    Else
                        .VlIcmsNF = Nothing
                    End If
                    If resultado("Vl_IcmsSTNF") IsNot DBNull.Value Then
                        .VlIcmsSTNF = CDec(resultado("Vl_IcmsSTNF"))
                    Else
                        .VlIcmsSTNF = Nothing
                    End If
                    If resultado("Vl_IsentasOuNaoTributada") IsNot DBNull.Value Then
                        .VlIsentasOuNaoTributada = CDec(resultado("Vl_IsentasOuNaoTributada"))
                    Else
                        .VlIsentasOuNaoTributada = Nothing
                    End If
                    If resultado("Vl_Outras") IsNot DBNull.Value Then
                        .VlOutras = CDec(resultado("Vl_Outras"))
                    Else
                        .VlOutras = Nothing
                    End If
                    If resultado("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = CStr(resultado("Cd_CgcCpf"))
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If resultado("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = CStr(resultado("Ds_SiglaUF"))
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If resultado("Ds_Especie") IsNot DBNull.Value Then
                        .DsEspecie = CStr(resultado("Ds_Especie"))
                    Else
                        .DsEspecie = String.Empty
                    End If
                    If resultado("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = CDate(resultado("Dt_Emissao"))
                    Else
                        .DtEmissao = Nothing
                    End If
                    If resultado("Ds_SerieSubSerie") IsNot DBNull.Value Then
                        .DsSerieSubSerie = CStr(resultado("Ds_SerieSubSerie"))
                    Else
                        .DsSerieSubSerie = String.Empty
                    End If
                    If resultado("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(resultado("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            ' Errors from _obter, Read or the conversions go on to the caller once the Finally
            ' block has closed the reader.
            Throw ex
        Finally
            ' Needed when _obter throws before returning a reader; without the test, Close on
            ' Nothing would hide the original exception.
            If resultado IsNot Nothing Then
                resultado.Close()
            End If
        End Try
        ' Nothing here means the keys passed validation but matched no row.
        Return registroDeEntradaICMSBO
    End Function

    ''' <summary>
    ''' Same delegation as _salvarRegistroDeEntradaICMS: the DescargaBO saves itself through its own
    ''' _salvar, and the same reference comes back.
    ''' </summary>
    Friend Function _salvarDescarga(ByVal DescargaBO As DescargaBO) As DescargaBO
        With DescargaBO
            ._salvar()
        End With
        Return DescargaBO
    End Function

    ''' <summary>
    ''' Deletes an unloading record identified by user, entry number and tank number. A new
    ''' DescargaBO on BDados is built here instead of taken from the caller, so only the three key
    ''' values need to be known. None of them is checked for zero.
    ''' </summary>
    Friend Sub _excluirDescarga(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer, ByVal NoTanque As Integer)

        Dim descargaBO As New DescargaBO(BDados)
        With descargaBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .NoEntrada = NoEntrada
            .NoTanque = NoTanque
            ' _consultar runs first, with the three keys already set, and _excluir then runs on
            ' the same instance. If _consultar throws, _excluir is never reached and nothing is
            ' deleted.
            ._consultar()
            ._excluir()
        End With
    End Sub

End Class
