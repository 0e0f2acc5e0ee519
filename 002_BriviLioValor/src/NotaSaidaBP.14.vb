' Loads cancelled and voided output-note records, and several kinds of cash-register movement,
' from the database into lists of value objects for integration. Every method follows the same
' path. It gets an INotaSaidaDAL from FabricaDeDados and passes the class's BDados plus its filter
' arguments to the matching DAL query. It then walks the returned DbDataReader row by row, copying
' each named column into a new VO that it appends to a list. A NULL column becomes a neutral
' default such as 0, String.Empty or Nothing, so callers never see DBNull, and the reader is
' closed in a Finally block whether mapping finishes or throws.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.DFe
Imports Newtonsoft.Json

Partial Public Class NotaSaidaBP

#Region "Metodos"

    ''' <summary>
    ''' Metodo responsável por consultar as notas saidas canceladas
    ''' </summary>
    ''' <returns>Lista de Notas Saidas Canceladas Integração</returns>
    Friend Function _consultarNotaSaidaCancelada(CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As List(Of Comum.NotaSaidaCanceladaIntegracaoVO)
        ' A DAL is requested from the factory on each call and nothing from it is kept in fields
        ' here, so no call in this file depends on another having run first.
        Dim _f As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()
        ' Starts as Nothing so the Finally block can tell whether the DAL call ever returned a
        ' reader; if the query throws, there is nothing to close.
        Dim _reader As System.Data.Common.DbDataReader = Nothing
        ' Created before the query runs, so a result with zero rows still returns an empty list
        ' with Count = 0, never Nothing.
        Dim lstNotaSaidaCancelada As New List(Of NotaSaidaCanceladaIntegracaoVO)
        Try
            ' BDados is always the first argument to the DAL query. The three filter values go
            ' through unchanged, so what each filter value selects, including zero, is decided by
            ' the DAL.
            _reader = _f._consultarNotaSaidaCancelada(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
            ' Read moves to the next row and returns False after the last one, so each row yields
            ' exactly one VO, in the order the query returns them.
            While _reader.Read
                Dim _NotaSaidaCancelada As New NotaSaidaCanceladaIntegracaoVO
                With _NotaSaidaCancelada
                    ' Each column is looked up by name and compared with DBNull.Value before
                    ' assignment, because assigning DBNull to a number, string or date property
                    ' fails the implicit conversion. A column name the query does not return makes
                    ' Item throw, which ends the whole call.
                    If Not _reader.Item("CODNF_CANCELAMENTO") Is DBNull.Value Then
                        .CODNF_CANCELAMENTO = _reader.Item("CODNF_CANCELAMENTO")
                    Else
                        .CODNF_CANCELAMENTO = 0
                    End If
                    If Not _reader.Item("IDEMPRESA") Is DBNull.Value Then
                        .IDEMPRESA = _reader.Item("IDEMPRESA")
                    Else
                        .IDEMPRESA = 0
                    End If
                    If Not _reader.Item("CODOPERADOR") Is DBNull.Value Then
                        .CODOPERADOR = _reader.Item("CODOPERADOR")
                    Else
                        .CODOPERADOR = 0
                    End If
                    If Not _reader.Item("NRONF") Is DBNull.Value Then
                        .NRONF = _reader.Item("NRONF")
                    Else
                        .NRONF = 0
                    End If
                    ' The order number is turned into text and trimmed, so padding around the
                    ' value is removed; for example, "  1234 " arrives as "1234". A NULL becomes
                    ' String.Empty here, not 0 as in the cash-register mappings below.
                    If Not _reader.Item("NROPEDIDO") Is DBNull.Value Then
                        .NROPEDIDO = _reader.Item("NROPEDIDO").ToString.Trim
                    Else
                        .NROPEDIDO = String.Empty
                    End If
                    ' Nothing is the default of whatever type DTCANCELAMENTO has, so callers must
                    ' test for that default rather than for DBNull.
                    If Not _reader.Item("DTCANCELAMENTO") Is DBNull.Value Then
                        .DTCANCELAMENTO = _reader.Item("DTCANCELAMENTO")
                    Else
                        .DTCANCELAMENTO = Nothing
                    End If
                    If Not _reader.Item("MODELO") Is DBNull.Value Then
                        .MODELO = _reader.Item("MODELO")
                    Else
                        .MODELO = 0
                    End If
                    If Not _reader.Item("SERIE") Is DBNull.Value Then
                        .SERIE = _reader.Item("SERIE")
                    Else
                        .SERIE = String.Empty
                    End If
                    If Not _reader.Item("CHAVENFE") Is DBNull.Value Then
                        .CHAVENFE = _reader.Item("CHAVENFE")
                    Else
                        .CHAVENFE = String.Empty
                    End If
                    If Not _reader.Item("PROTOCOLO_CANCELAMENTO") Is DBNull.Value Then
                        .PROTOCOLO_CANCELAMENTO = _reader.Item("PROTOCOLO_CANCELAMENTO")
                    Else
                        .PROTOCOLO_CANCELAMENTO = String.Empty
                    End If
                    If Not _reader.Item("STATUSCANCELAMENTO") Is DBNull.Value Then
                        .STATUSCANCELAMENTO = _reader.Item("STATUSCANCELAMENTO")
                    Else
                        .STATUSCANCELAMENTO = String.Empty
                    End If
                    If Not _reader.Item("MOTIVO") Is DBNull.Value Then
                        .MOTIVO = _reader.Item("MOTIVO")
                    Else
                        .MOTIVO = String.Empty
                    End If
                    If Not _reader.Item("CHAVE") Is DBNull.Value Then
                        .CHAVE = _reader.Item("CHAVE")
                    Else
                        .CHAVE = String.Empty
                    End If
                    If Not _reader.Item("ARQUIVO_XML_CANCELAMENTO") Is DBNull.Value Then
                        ' The cancellation XML comes back as raw bytes and is decoded as UTF-8
                        ' into a string. DirectCast needs the column value to be exactly a Byte
                        ' array; any other runtime type raises an InvalidCastException and ends
                        ' the call. Byte sequences that are not valid UTF-8 are replaced by the
                        ' decoder rather than rejected.
                        .ARQUIVO_XML_CANCELAMENTO = System.Text.Encoding.UTF8.GetString(DirectCast(_reader.Item("ARQUIVO_XML_CANCELAMENTO"), Byte()))
                    Else
                        .ARQUIVO_XML_CANCELAMENTO = String.Empty
                    End If
                End With
                ' The VO is added only after every column is mapped, so a failure on any column
                ' never leaves a half-filled object in the list.
                lstNotaSaidaCancelada.Add(_NotaSaidaCancelada)
            End While
        Catch ex As Exception
            ' Any exception from the DAL call or from mapping is passed on to the caller, so no
            ' partial list is returned; the Finally block still runs before control leaves the
            ' method.
            Throw ex
        Finally
            ' Closing here releases the reader on both the normal path and the exception path. The
            ' Nothing check covers a DAL call that threw before _reader was assigned.
            If Not _reader Is Nothing Then
                _reader.Close()
            End If
        End Try
        Return lstNotaSaidaCancelada
    End Function

    ''' <summary>
    ''' Metodo responsável por consultar as notas saidas inutilizadas
    ''' </summary>
    ''' <returns>Lista de Notas Saidas Inutilizadas Integração</returns>
    Friend Function _consultarNotaSaidaInutilizada(ByRef CdPessoaUsuaria As Integer, CdTipoNF As Integer, ByRef NoNota As Integer) As List(Of Comum.NotaSaidaInutilizadaIntegracaoVO)
        Dim _f As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()
        Dim _reader As System.Data.Common.DbDataReader = Nothing
        Dim lstNotaSaidaInutilizada As New List(Of NotaSaidaInutilizadaIntegracaoVO)
        Try
            ' CdPessoaUsuaria and NoNota are ByRef while CdTipoNF is ByVal. This method never
            ' assigns any of them, so a caller's variables can change only if the DAL query writes
            ' to them.
            _reader = _f._consultarNotaSaidaInutilizada(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
            While _reader.Read
                Dim _NotaSaidaInutilizada As New NotaSaidaInutilizadaIntegracaoVO
                With _NotaSaidaInutilizada
                    If Not _reader.Item("CODINUTILIZACAO") Is DBNull.Value Then
                        .CODINUTILIZACAO = _reader.Item("CODINUTILIZACAO")
                    Else
                        .CODINUTILIZACAO = 0
                    End If
                    ' DATA and DTCADASTRO are separate date columns, and each falls back to
                    ' Nothing independently when NULL.
                    If Not _reader.Item("DATA") Is DBNull.Value Then
                        .DATA = _reader.Item("DATA")
                    Else
                        .DATA = Nothing
                    End If
                    ' NUMERACAO_INI and NUMERACAO_FIM are mapped independently, so a row with only
                    ' the end NULL yields a range such as 15 to 0. Nothing here checks that the
                    ' start is at most the end.
                    If Not _reader.Item("NUMERACAO_INI") Is DBNull.Value Then
                        .NUMERACAO_INI = _reader.Item("NUMERACAO_INI")
                    Else
                        .NUMERACAO_INI = 0
                    End If
                    If Not _reader.Item("NUMERACAO_FIM") Is DBNull.Value Then
                        .NUMERACAO_FIM = _reader.Item("NUMERACAO_FIM")
                    Else
                        .NUMERACAO_FIM = 0
                    End If
                    If Not _reader.Item("PROTOCOLO") Is DBNull.Value Then
                        .PROTOCOLO = _reader.Item("PROTOCOLO")
                    Else
                        .PROTOCOLO = String.Empty
                    End If
                    If Not _reader.Item("SERIE") Is DBNull.Value Then
                        .SERIE = _reader.Item("SERIE")
                    Else
                        .SERIE = String.Empty
                    End If
                    If Not _reader.Item("CODEMPRESA") Is DBNull.Value Then
                        .CODEMPRESA = _reader.Item("CODEMPRESA")
                    Else
                        .CODEMPRESA = 0
                    End If
                    If Not _reader.Item("DTCADASTRO") Is DBNull.Value Then
                        .DTCADASTRO = _reader.Item("DTCADASTRO")
                    Else
                        .DTCADASTRO = Nothing
                    End If
                    ' TIPONF falls back to String.Empty, unlike the numeric columns above, which
                    ' fall back to 0.
                    If Not _reader.Item("TIPONF") Is DBNull.Value Then
                        .TIPONF = _reader.Item("TIPONF")
                    Else
                        .TIPONF = String.Empty
                    End If
                End With
                ' One VO is appended per row, so the list length equals the number of rows the DAL
                ' query returned.
                lstNotaSaidaInutilizada.Add(_NotaSaidaInutilizada)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not _reader Is Nothing Then
                _reader.Close()
            End If
        End Try
        ' The list is returned only after the Finally block has closed the reader, so the caller
        ' receives fully built objects and no open reader.
        Return lstNotaSaidaInutilizada
    End Function

    ''' <summary>
    ''' Metodo responsável por consultar as notas cupom fiscal
    ''' </summary>
    ''' <returns>Lista de Notas Saidas Cupom Integração</returns>
    Friend Function _consultarCaixaVenda(CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As List(Of Comum.CaixaVendaIntegracaoVO)
        Dim _f As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()
        Dim _reader As System.Data.Common.DbDataReader = Nothing
        Dim lstCaixaVenda As New List(Of CaixaVendaIntegracaoVO)
        Try
            ' Takes the same three filter arguments as the cancelled-note query, but they go to
            ' the DAL's _consultarCaixaVenda query.
            _reader = _f._consultarCaixaVenda(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
            While _reader.Read
                Dim _CaixaVenda As New CaixaVendaIntegracaoVO
                With _CaixaVenda
                    If Not _reader.Item("NROPDV") Is DBNull.Value Then
                        .NroPDV = _reader.Item("NROPDV")
                    Else
                        .NroPDV = 0
                    End If
                    If Not _reader.Item("DATA") Is DBNull.Value Then
                        .Data = _reader.Item("DATA")
                    Else
                        .Data = Nothing
                    End If
                    If Not _reader.Item("CODOPERADORA") Is DBNull.Value Then
                        .CodOperadora = _reader.Item("CODOPERADORA")
                    Else
                        .CodOperadora = 0
                    End If
                    ' The trimmed text of NROPEDIDO is assigned to NroPedido, and a NULL becomes 0
                    ' rather than String.Empty. The value is converted to NroPedido's type on
                    ' assignment, so text that does not fit that type raises an exception for the
                    ' whole call.
                    If Not _reader.Item("NROPEDIDO") Is DBNull.Value Then
                        .NroPedido = _reader.Item("NROPEDIDO").ToString.Trim
                    Else
                        .NroPedido = 0
                    End If
                    If Not _reader.Item("OPERACAO") Is DBNull.Value Then
                        .Operacao = _reader.Item("OPERACAO")
                    Else
                        .Operacao = String.Empty
                    End If
                    If Not _reader.Item("DEBITO_CREDITO") Is DBNull.Value Then
                        .DebitoCredito = _reader.Item("DEBITO_CREDITO")
                    Else
                        .DebitoCredito = String.Empty
                    End If
                    ' VALOR, TROCO and GT fall back to the Double literal 0.0 when NULL, while
                    ' NROPDV, CODOPERADORA, COO, GNF and IDEMPRESA fall back to 0. For example, a
                    ' NULL TROCO reads as 0.0.
                    If Not _reader.Item("VALOR") Is DBNull.Value Then
                        .Valor = _reader.Item("VALOR")
                    Else
                        .Valor = 0.0
                    End If
                    If Not _reader.Item("TROCO") Is DBNull.Value Then
                        .Troco = _reader.Item("TROCO")
                    Else
                        .Troco = 0.0
                    End If
                    If Not _reader.Item("COO") Is DBNull.Value Then
                        .Coo = _reader.Item("COO")
                    Else
                        .Coo = 0
                    End If
                    If Not _reader.Item("GNF") Is DBNull.Value Then
                        .Gnf = _reader.Item("GNF")
                    Else
                        .Gnf = 0
                    End If
                    If Not _reader.Item("IDEMPRESA") Is DBNull.Value Then
                        .IdEmpresa = _reader.Item("IDEMPRESA")
                    Else
                        .IdEmpresa = 0
                    End If
                    If Not _reader.Item("GT") Is DBNull.Value Then
                        .GT = _reader.Item("GT")
                    Else
                        .GT = 0.0
                    End If
                    ' A NULL CHAVE becomes String.Empty, so callers should test for an empty
                    ' string rather than for Nothing.
                    If Not _reader.Item("CHAVE") Is DBNull.Value Then
                        .Chave = _reader.Item("CHAVE")
                    Else
                        .Chave = String.Empty
                    End If
                End With
                ' The list keeps reader order, so any ordering the query applies to the rows
                ' carries through to the caller.
                lstCaixaVenda.Add(_CaixaVenda)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not _reader Is Nothing Then
                _reader.Close()
            End If
        End Try
        Return lstCaixaVenda
    End Function

    ''' <summary>
    ''' Metodo responsável por consultar as sangrias do caixa
    ''' </summary>
    ''' <returns>Lista de Movimentos de Caixa Integração</returns>
    Friend Function _consultarCaixaSangria(ByRef CdPessoaUsuaria As Integer, ByRef CdSangria As Integer) As List(Of Comum.CaixaVendaIntegracaoVO)
        Dim _f As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()
        Dim _reader As System.Data.Common.DbDataReader = Nothing
        Dim lstCaixaVenda As New List(Of CaixaVendaIntegracaoVO)
        Try
            ' Filters only by CdSangria, with no CdTipoNF or NoNota. Both arguments are ByRef, and
            ' this method never assigns them.
            _reader = _f._consultarCaixaSangria(BDados, CdPessoaUsuaria, CdSangria)
            While _reader.Read
                ' Rows of this query reuse CaixaVendaIntegracaoVO and the same column mapping as
                ' _consultarCaixaVenda, so callers can handle these rows and sale rows through one
                ' type.
                Dim _CaixaVenda As New CaixaVendaIntegracaoVO
                With _CaixaVenda
                    If Not _reader.Item("NROPDV") Is DBNull.Value Then
                        .NroPDV = _reader.Item("NROPDV")
                    Else
                        .NroPDV = 0
                    End If
                    If Not _reader.Item("DATA") Is DBNull.Value Then
                        .Data = _reader.Item("DATA")
                    Else
                        .Data = Nothing
                    End If
                    If Not _reader.Item("CODOPERADORA") Is DBNull.Value Then
                        .CodOperadora = _reader.Item("CODOPERADORA")
                    Else
                        .CodOperadora = 0
                    End If
                    If Not _reader.Item("NROPEDIDO") Is DBNull.Value Then
                        ' The order number is trimmed text here too, with 0 for NULL, so a missing
                        ' order number is indistinguishable from a literal 0 once mapped.
                        .NroPedido = _reader.Item("NROPEDIDO").ToString.Trim
                    Else
                        .NroPedido = 0
                    End If
                    If Not _reader.Item("OPERACAO") Is DBNull.Value Then
                        .Operacao = _reader.Item("OPERACAO")
                    Else
                        .Operacao = String.Empty
                    End If
                    If Not _reader.Item("DEBITO_CREDITO") Is DBNull.Value Then
                        .DebitoCredito = _reader.Item("DEBITO_CREDITO")
                    Else
                        .DebitoCredito = String.Empty
                    End If
                    If Not _reader.Item("VALOR") Is DBNull.Value Then
                        .Valor = _reader.Item("VALOR")
                    Else
                        .Valor = 0.0
                    End If
                    If Not _reader.Item("TROCO") Is DBNull.Value Then
                        .Troco = _reader.Item("TROCO")
                    Else
                        .Troco = 0.0
                    End If
                    If Not _reader.Item("COO") Is DBNull.Value Then
                        .Coo = _reader.Item("COO")
                    Else
                        .Coo = 0
                    End If
                    If Not _reader.Item("GNF") Is DBNull.Value Then
                        .Gnf = _reader.Item("GNF")
                    Else
                        .Gnf = 0
                    End If
                    If Not _reader.Item("IDEMPRESA") Is DBNull.Value Then
                        .IdEmpresa = _reader.Item("IDEMPRESA")
                    Else
                        .IdEmpresa = 0
                    End If
                    If Not _reader.Item("GT") Is DBNull.Value Then
                        .GT = _reader.Item("GT")
                    Else
                        .GT = 0.0
                    End If
                    ' CHAVE is read for these rows as in the sale queries, with String.Empty for
                    ' NULL.
                    If Not _reader.Item("CHAVE") Is DBNull.Value Then
                        .Chave = _reader.Item("CHAVE")
                    Else
                        .Chave = String.Empty
                    End If
                End With
                ' Each row becomes its own VO instance; no row is merged with or checked against
                ' earlier rows, so duplicate rows from the query appear twice in the list.
                lstCaixaVenda.Add(_CaixaVenda)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not _reader Is Nothing Then
                _reader.Close()
            End If
        End Try
        Return lstCaixaVenda
    End Function

    ''' <summary>
    ''' Metodo responsável por consultar os suprimentos do caixa
    ''' </summary>
    ''' <returns>Lista de Movimentos de Caixa Integração</returns>
    Friend Function _consultarCaixaSuprimento(CdPessoaUsuaria As Integer, NoRecebimento As Integer) As List(Of Comum.CaixaVendaIntegracaoVO)
        Dim _f As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()
        Dim _reader As System.Data.Common.DbDataReader = Nothing
        Dim lstCaixaVenda As New List(Of CaixaVendaIntegracaoVO)
        Try
            ' Filters by NoRecebimento instead of a note number, and maps rows into the same VO
            ' type as the sale and CdSangria queries.
            _reader = _f._consultarCaixaSuprimento(BDados, CdPessoaUsuaria, NoRecebimento)
            While _reader.Read
                Dim _CaixaVenda As New CaixaVendaIntegracaoVO
                With _CaixaVenda
                    If Not _reader.Item("NROPDV") Is DBNull.Value Then
                        .NroPDV = _reader.Item("NROPDV")
                    Else
                        .NroPDV = 0
                    End If
                    If Not _reader.Item("DATA") Is DBNull.Value Then
                        .Data = _reader.Item("DATA")
                    Else
                        .Data = Nothing
                    End If
                    If Not _reader.Item("CODOPERADORA") Is DBNull.Value Then
                        .CodOperadora = _reader.Item("CODOPERADORA")
                    Else
                        .CodOperadora = 0
                    End If
                    If Not _reader.Item("NROPEDIDO") Is DBNull.Value Then
                        .NroPedido = _reader.Item("NROPEDIDO").ToString.Trim
                    Else
                        .NroPedido = 0
                    End If
                    If Not _reader.Item("OPERACAO") Is DBNull.Value Then
                        .Operacao = _reader.Item("OPERACAO")
                    Else
                        .Operacao = String.Empty
                    End If
                    If Not _reader.Item("DEBITO_CREDITO") Is DBNull.Value Then
                        .DebitoCredito = _reader.Item("DEBITO_CREDITO")
                    Else
                        .DebitoCredito = String.Empty
                    End If
                    If Not _reader.Item("VALOR") Is DBNull.Value Then
                        .Valor = _reader.Item("VALOR")
                    Else
                        .Valor = 0.0
                    End If
                    If Not _reader.Item("TROCO") Is DBNull.Value Then
                        .Troco = _reader.Item("TROCO")
                    Else
                        .Troco = 0.0
                    End If
                    ' COO and GNF are copied as returned, with 0 standing in for NULL.
                    If Not _reader.Item("COO") Is DBNull.Value Then
                        .Coo = _reader.Item("COO")
                    Else
                        .Coo = 0
                    End If
                    If Not _reader.Item("GNF") Is DBNull.Value Then
                        .Gnf = _reader.Item("GNF")
                    Else
                        .Gnf = 0
                    End If
                    If Not _reader.Item("IDEMPRESA") Is DBNull.Value Then
                        .IdEmpresa = _reader.Item("IDEMPRESA")
                    Else
                        .IdEmpresa = 0
                    End If
                    If Not _reader.Item("GT") Is DBNull.Value Then
                        .GT = _reader.Item("GT")
                    Else
                        .GT = 0.0
                    End If
                End With
                ' No CHAVE column is read in this mapping, so Chave keeps whatever value a new
                ' CaixaVendaIntegracaoVO starts with. Callers that group these rows with the other
                ' cash-register rows should not rely on Chave for them.
                lstCaixaVenda.Add(_CaixaVenda)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not _reader Is Nothing Then
                _reader.Close()
            End If
        End Try
        ' An empty result returns an empty list; an error in the DAL call or in mapping returns
        ' nothing and propagates instead.
        Return lstCaixaVenda
    End Function

    ''' <summary>
    ''' Metodo responsável por consultar as vendas a crédito do caixa
    ''' </summary>
    ''' <returns>Lista de Notas Saidas Cupom Integração</returns>
    Friend Function _consultarCaixaVendaACredito(CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As List(Of Comum.CaixaVendaIntegracaoVO)
        Dim _f As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()
        Dim _reader As System.Data.Common.DbDataReader = Nothing
        Dim lstCaixaVenda As New List(Of CaixaVendaIntegracaoVO)
        Try
            ' Same filters and column mapping as _consultarCaixaVenda; only the DAL query differs,
            ' so both lists have the same shape and can be combined by a caller.
            _reader = _f._consultarCaixaVendaACredito(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
            While _reader.Read
                Dim _CaixaVenda As New CaixaVendaIntegracaoVO
                With _CaixaVenda
                    If Not _reader.Item("NROPDV") Is DBNull.Value Then
                        .NroPDV = _reader.Item("NROPDV")
                    Else
                        .NroPDV = 0
                    End If
                    If Not _reader.Item("DATA") Is DBNull.Value Then
                        .Data = _reader.Item("DATA")
                    Else
                        .Data = Nothing
                    End If
                    If Not _reader.Item("CODOPERADORA") Is DBNull.Value Then
                        .CodOperadora = _reader.Item("CODOPERADORA")
                    Else
                        .CodOperadora = 0
                    End If
                    If Not _reader.Item("NROPEDIDO") Is DBNull.Value Then
                        .NroPedido = _reader.Item("NROPEDIDO").ToString.Trim
                    Else
                        .NroPedido = 0
                    End If
                    If Not _reader.Item("OPERACAO") Is DBNull.Value Then
                        .Operacao = _reader.Item("OPERACAO")
                    Else
                        .Operacao = String.Empty
                    End If
                    If Not _reader.Item("DEBITO_CREDITO") Is DBNull.Value Then
                        .DebitoCredito = _reader.Item("DEBITO_CREDITO")
                    Else
                        .DebitoCredito = String.Empty
                    End If
                    If Not _reader.Item("VALOR") Is DBNull.Value Then
                        .Valor = _reader.Item("VALOR")
                    Else
                        .Valor = 0.0
                    End If
                    If Not _reader.Item("TROCO") Is DBNull.Value Then
                        .Troco = _reader.Item("TROCO")
                    Else
                        .Troco = 0.0
                    End If
                    If Not _reader.Item("COO") Is DBNull.Value Then
                        .Coo = _reader.Item("COO")
                    Else
                        .Coo = 0
                    End If
                    If Not _reader.Item("GNF") Is DBNull.Value Then
                        .Gnf = _reader.Item("GNF")
                    Else
                        .Gnf = 0
                    End If
                    If Not _reader.Item("IDEMPRESA") Is DBNull.Value Then
                        .IdEmpresa = _reader.Item("IDEMPRESA")
                    Else
                        .IdEmpresa = 0
                    End If
                    If Not _reader.Item("GT") Is DBNull.Value Then
                        .GT = _reader.Item("GT")
                    Else
                        .GT = 0.0
                    End If
                    ' CHAVE is mapped here as in _consultarCaixaVenda, with String.Empty standing
                    ' in for NULL.
                    If Not _reader.Item("CHAVE") Is DBNull.Value Then
                        .Chave = _reader.Item("CHAVE")
                    Else
                        .Chave = String.Empty
                    End If
                End With
                lstCaixaVenda.Add(_CaixaVenda)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not _reader Is Nothing Then
                _reader.Close()
            End If
        End Try
        ' Returns after the reader is closed; the list holds one VO per row read, in reader order,
        ' and is empty when the query matched nothing.
        Return lstCaixaVenda
    End Function

#End Region

End Class
