' Reads, inserts, updates and deletes AReceberEnvia rows in Firebird, using a connection and, for
' writes, a transaction that the caller opens and owns. The SQL text comes from
' AReceberEnviaDALSQLFirebird. Private builder functions wrap that text in an FbCommand with its
' parameters declared. The CRUD methods then fill those parameters from the arguments or from an
' AReceberEnviaIntegracaoVO, sending zero, empty or Nothing as DBNull, and run the command. A
' Firebird error is rethrown as ExecuteSqlException carrying the SQL and parameter text, so
' callers see one exception type for database failures.
Imports FirebirdSql.Data.FirebirdClient
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

Public Class AReceberEnviaDALFirebird
    Implements IAReceberEnvia


#Region "Metodos Abstratos"

#Region "Metodos CRUD"

    ''' <summary>
    ''' Responsavel por consultar um registro AReceberEnvia
    ''' </summary>
    ''' <param name="Conexao">Conexao existente com o Firebird</param>
    ''' <returns>FbDataReader</returns>
    Private Function _consultar(ByRef Conexao As FbConnection,
                       ByRef CdPessoaUsuaria As Integer,
                       ByRef DtEmissao As Date,
                       ByRef NoCupomFiscal As Integer,
                       ByRef NoImpressora As Byte) As FbDataReader Implements IAReceberEnvia._consultar

        ' The same four values build the SQL text and decide below which parameters get added, so
        ' the text must name a placeholder for each filter value that is not zero or Nothing;
        ' otherwise Firebird rejects the command.
        Dim SQL As String = AReceberEnviaDALSQLFirebird._consultarSQL(CdPessoaUsuaria,
                                                                    DtEmissao,
                                                                    NoCupomFiscal,
                                                                    NoImpressora)

        Dim Comando As New FbCommand(SQL, Conexao)

        ' Zero means "no filter on this column": with CdPessoaUsuaria = 0 no parameter is added,
        ' so a record with code 0 can't be searched for by this method.
        If CdPessoaUsuaria <> 0 Then
            Comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            ' The value assigned here replaces whatever the Add call on the previous line stored,
            ' so this is the value sent to Firebird.
            Comando.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End If

        ' For a Date, Nothing is the default value (midnight, 1 January of year 1), so only that
        ' exact date skips the emission-date filter.
        If DtEmissao <> Nothing Then
            Comando.Parameters.Add("@DtEmissao", SqlDbType.DateTime)
            Comando.Parameters("@DtEmissao").Value = DtEmissao
        End If

        If NoCupomFiscal <> 0 Then
            Comando.Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
            Comando.Parameters("@NoCupomFiscal").Value = NoCupomFiscal
        End If

        ' NoImpressora is a Byte, so a printer filter can only be 1 to 255, and 0 leaves printer
        ' number out of the query.
        If NoImpressora <> 0 Then
            Comando.Parameters.Add("@NoImpressora", SqlDbType.Int)
            Comando.Parameters("@NoImpressora").Value = NoImpressora
        End If

        Try
            ' The reader is returned still open and the command is not disposed here, so closing
            ' the reader is up to the caller, and the connection stays busy until then.
            Return Comando.ExecuteReader

        Catch ex As FbException
            ' MergeSqlEParametro puts the SQL and the parameter values into the message, so a
            ' failed query shows exactly what was sent.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)

        Catch ex As Exception
            ' Exceptions that are not FbException leave this method without being wrapped.
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Respnsavel por incluir o registro do AReceber
    ''' </summary>
    ''' <param name="Conexao">Conexao com o Banco</param>
    ''' <param name="FbTransacao">Transacao</param>
    ''' <param name="AReceberEnviaIntegracaoVO">Objeto de Acessor de Dados</param>
    Private Sub _incluir(ByRef Conexao As FbConnection,
                 ByRef FbTransacao As FbTransaction,
                 ByRef AReceberEnviaIntegracaoVO As AReceberEnviaIntegracaoVO) Implements IAReceberEnvia._incluir
        ' The builder returns a command with all 23 parameters already declared, so each block
        ' below must give every one of them either a value or DBNull before execution.
        Dim Comando As FbCommand = _consultarComandoIncluir(Conexao)
        Dim O As AReceberEnviaIntegracaoVO = AReceberEnviaIntegracaoVO

        ' A CodRCB of 0 is written as NULL, not 0, and every other integer code below follows the
        ' same zero-to-NULL rule.
        If O.CodRCB <> 0 Then
            Comando.Parameters("@CODRCB").Value = O.CodRCB
        Else
            Comando.Parameters("@CODRCB").Value = Convert.DBNull
        End If

        ' VB string comparison treats Nothing as equal to "", so a Duplicata that is either
        ' Nothing or empty is written as NULL. The other string fields follow the same rule.
        If O.Duplicata <> String.Empty Then
            Comando.Parameters("@DUPLICATA").Value = O.Duplicata
        Else
            Comando.Parameters("@DUPLICATA").Value = Convert.DBNull
        End If

        If O.NroCupom <> String.Empty Then
            Comando.Parameters("@NROCUPOM").Value = O.NroCupom
        Else
            Comando.Parameters("@NROCUPOM").Value = Convert.DBNull
        End If

        If O.DoCNF <> String.Empty Then
            Comando.Parameters("@DOCNF").Value = O.DoCNF
        Else
            Comando.Parameters("@DOCNF").Value = Convert.DBNull
        End If

        If O.Obs <> String.Empty Then
            Comando.Parameters("@OBS").Value = O.Obs
        Else
            Comando.Parameters("@OBS").Value = Convert.DBNull
        End If

        ' A DtVenda left at the Date default is written as NULL, so an unset sale date never
        ' reaches the table as year 1.
        If O.DtVenda <> Nothing Then
            Comando.Parameters("@DTVENDA").Value = O.DtVenda
        Else
            Comando.Parameters("@DTVENDA").Value = Convert.DBNull
        End If

        If O.CodVendedor <> 0 Then
            Comando.Parameters("@CODVENDEDOR").Value = O.CodVendedor
        Else
            Comando.Parameters("@CODVENDEDOR").Value = Convert.DBNull
        End If

        If O.CodCobrador <> 0 Then
            Comando.Parameters("@CODCOBRADOR").Value = O.CodCobrador
        Else
            Comando.Parameters("@CODCOBRADOR").Value = Convert.DBNull
        End If

        If O.CodOperador <> 0 Then
            Comando.Parameters("@CODOPERADOR").Value = O.CodOperador
        Else
            Comando.Parameters("@CODOPERADOR").Value = Convert.DBNull
        End If

        If O.CodParceiro <> 0 Then
            Comando.Parameters("@CODPARCEIRO").Value = O.CodParceiro
        Else
            Comando.Parameters("@CODPARCEIRO").Value = Convert.DBNull
        End If

        If O.Quitada <> String.Empty Then
            Comando.Parameters("@QUITADA").Value = O.Quitada
        Else
            Comando.Parameters("@QUITADA").Value = Convert.DBNull
        End If

        If O.Logado <> String.Empty Then
            Comando.Parameters("@LOGADO").Value = O.Logado
        Else
            Comando.Parameters("@LOGADO").Value = Convert.DBNull
        End If

        If O.NroPedido <> String.Empty Then
            Comando.Parameters("@NROPEDIDO").Value = O.NroPedido
        Else
            Comando.Parameters("@NROPEDIDO").Value = Convert.DBNull
        End If

        If O.CodEmpresa <> 0 Then
            Comando.Parameters("@CODEMPRESA").Value = O.CodEmpresa
        Else
            Comando.Parameters("@CODEMPRESA").Value = Convert.DBNull
        End If

        If O.Gerado <> String.Empty Then
            Comando.Parameters("@GERADO").Value = O.Gerado
        Else
            Comando.Parameters("@GERADO").Value = Convert.DBNull
        End If

        ' If Valor is numeric, Nothing compares as zero, so a Valor of exactly 0 is stored as NULL
        ' rather than 0.
        If O.Valor <> Nothing Then
            Comando.Parameters("@VALOR").Value = O.Valor
        Else
            Comando.Parameters("@VALOR").Value = Convert.DBNull
        End If

        ' Same rule as Valor: a TxJuros of zero becomes NULL, so an interest-free record and one
        ' with no rate look alike in the table.
        If O.TxJuros <> Nothing Then
            Comando.Parameters("@TXJUROS").Value = O.TxJuros
        Else
            Comando.Parameters("@TXJUROS").Value = Convert.DBNull
        End If

        If O.DtVenc <> Nothing Then
            Comando.Parameters("@DTVENC").Value = O.DtVenc
        Else
            Comando.Parameters("@DTVENC").Value = Convert.DBNull
        End If

        If O.TipoDoc <> String.Empty Then
            Comando.Parameters("@TIPODOC").Value = O.TipoDoc
        Else
            Comando.Parameters("@TIPODOC").Value = Convert.DBNull
        End If

        ' NroDup, CodPDV and IdPGTO are also tested against Nothing, so for numeric properties a
        ' value of 0 is sent as NULL.
        If O.NroDup <> Nothing Then
            Comando.Parameters("@NRODUP").Value = O.NroDup
        Else
            Comando.Parameters("@NRODUP").Value = Convert.DBNull
        End If

        If O.CodPDV <> Nothing Then
            Comando.Parameters("@CODPDV").Value = O.CodPDV
        Else
            Comando.Parameters("@CODPDV").Value = Convert.DBNull
        End If

        If O.IdPGTO <> Nothing Then
            Comando.Parameters("@IDPGTO").Value = O.IdPGTO
        Else
            Comando.Parameters("@IDPGTO").Value = Convert.DBNull
        End If

        ' CHAVE is declared with size 14 in the builder, and empty or Nothing is sent as NULL.
        If O.Chave <> String.Empty Then
            Comando.Parameters("@CHAVE").Value = O.Chave
        Else
            Comando.Parameters("@CHAVE").Value = Convert.DBNull
        End If
        Try
            ' Attaching the caller's transaction makes the insert commit or roll back together
            ' with the caller's other work, because this method neither commits nor rolls back.
            Comando.Transaction = FbTransacao
            Comando.ExecuteNonQuery()
        Catch ex As FbException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally
            ' The command is disposed on both success and failure. The connection and the
            ' transaction are left open for the caller.
            Comando.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Respnsavel por alterar o registro do AReceber
    ''' </summary>
    ''' <param name="Conexao">Conexao com o Banco</param>
    ''' <param name="FbTransacao">Transacao</param>
    ''' <param name="AReceberEnviaIntegracaoVO">Objeto de Acessor de Dados</param>
    Private Sub _alterar(ByRef Conexao As FbConnection,
                 ByRef FbTransacao As FbTransaction,
                 ByRef AReceberEnviaIntegracaoVO As AReceberEnviaIntegracaoVO) Implements IAReceberEnvia._alterar

        ' Uses the same field-to-parameter rules as _incluir, but with the update command. That
        ' command declares @DTVENC as SqlDbType.Date, while the insert declares it as DateTime.
        Dim Comando As FbCommand = _consultarComandoAtualizar(Conexao)
        Dim O As AReceberEnviaIntegracaoVO = AReceberEnviaIntegracaoVO

        ' The key gets the same zero-to-DBNull rule as the data fields, so a VO with CodRCB = 0
        ' sends NULL as its CODRCB value.
        If O.CodRCB <> 0 Then
            Comando.Parameters("@CODRCB").Value = O.CodRCB
        Else
            Comando.Parameters("@CODRCB").Value = Convert.DBNull
        End If

        If O.Duplicata <> String.Empty Then
            Comando.Parameters("@DUPLICATA").Value = O.Duplicata
        Else
            Comando.Parameters("@DUPLICATA").Value = Convert.DBNull
        End If

        If O.NroCupom <> String.Empty Then
            Comando.Parameters("@NROCUPOM").Value = O.NroCupom
        Else
            Comando.Parameters("@NROCUPOM").Value = Convert.DBNull
        End If

        If O.DoCNF <> String.Empty Then
            Comando.Parameters("@DOCNF").Value = O.DoCNF
        Else
            Comando.Parameters("@DOCNF").Value = Convert.DBNull
        End If

        If O.Obs <> String.Empty Then
            Comando.Parameters("@OBS").Value = O.Obs
        Else
            Comando.Parameters("@OBS").Value = Convert.DBNull
        End If

        ' A DtVenda left at the Date default is sent as NULL, the same as in the insert.
        If O.DtVenda <> Nothing Then
            Comando.Parameters("@DTVENDA").Value = O.DtVenda
        Else
            Comando.Parameters("@DTVENDA").Value = Convert.DBNull
        End If

        If O.CodVendedor <> 0 Then
            Comando.Parameters("@CODVENDEDOR").Value = O.CodVendedor
        Else
            Comando.Parameters("@CODVENDEDOR").Value = Convert.DBNull
        End If

        If O.CodCobrador <> 0 Then
            Comando.Parameters("@CODCOBRADOR").Value = O.CodCobrador
        Else
            Comando.Parameters("@CODCOBRADOR").Value = Convert.DBNull
        End If

        If O.CodOperador <> 0 Then
            Comando.Parameters("@CODOPERADOR").Value = O.CodOperador
        Else
            Comando.Parameters("@CODOPERADOR").Value = Convert.DBNull
        End If

        If O.CodParceiro <> 0 Then
            Comando.Parameters("@CODPARCEIRO").Value = O.CodParceiro
        Else
            Comando.Parameters("@CODPARCEIRO").Value = Convert.DBNull
        End If

        If O.Quitada <> String.Empty Then
            Comando.Parameters("@QUITADA").Value = O.Quitada
        Else
            Comando.Parameters("@QUITADA").Value = Convert.DBNull
        End If

        If O.Logado <> String.Empty Then
            Comando.Parameters("@LOGADO").Value = O.Logado
        Else
            Comando.Parameters("@LOGADO").Value = Convert.DBNull
        End If

        If O.NroPedido <> String.Empty Then
            Comando.Parameters("@NROPEDIDO").Value = O.NroPedido
        Else
            Comando.Parameters("@NROPEDIDO").Value = Convert.DBNull
        End If

        If O.CodEmpresa <> 0 Then
            Comando.Parameters("@CODEMPRESA").Value = O.CodEmpresa
        Else
            Comando.Parameters("@CODEMPRESA").Value = Convert.DBNull
        End If

        If O.Gerado <> String.Empty Then
            Comando.Parameters("@GERADO").Value = O.Gerado
        Else
            Comando.Parameters("@GERADO").Value = Convert.DBNull
        End If

        ' With a numeric Valor, an update to exactly 0 writes NULL, so no update can store a zero
        ' value in that column.
        If O.Valor <> Nothing Then
            Comando.Parameters("@VALOR").Value = O.Valor
        Else
            Comando.Parameters("@VALOR").Value = Convert.DBNull
        End If

        If O.TxJuros <> Nothing Then
            Comando.Parameters("@TXJUROS").Value = O.TxJuros
        Else
            Comando.Parameters("@TXJUROS").Value = Convert.DBNull
        End If

        If O.DtVenc <> Nothing Then
            Comando.Parameters("@DTVENC").Value = O.DtVenc
        Else
            Comando.Parameters("@DTVENC").Value = Convert.DBNull
        End If

        If O.TipoDoc <> String.Empty Then
            Comando.Parameters("@TIPODOC").Value = O.TipoDoc
        Else
            Comando.Parameters("@TIPODOC").Value = Convert.DBNull
        End If

        If O.NroDup <> Nothing Then
            Comando.Parameters("@NRODUP").Value = O.NroDup
        Else
            Comando.Parameters("@NRODUP").Value = Convert.DBNull
        End If


        ' CodPDV and IdPGTO are sent as NULL when they compare equal to Nothing, which is 0 for
        ' numeric properties.
        If O.CodPDV <> Nothing Then
            Comando.Parameters("@CODPDV").Value = O.CodPDV
        Else
            Comando.Parameters("@CODPDV").Value = Convert.DBNull
        End If

        If O.IdPGTO <> Nothing Then
            Comando.Parameters("@IDPGTO").Value = O.IdPGTO
        Else
            Comando.Parameters("@IDPGTO").Value = Convert.DBNull
        End If

        If O.Chave <> String.Empty Then
            Comando.Parameters("@CHAVE").Value = O.Chave
        Else
            Comando.Parameters("@CHAVE").Value = Convert.DBNull
        End If


        Try
            ' The update runs inside the caller's transaction, so whether the changed row persists
            ' depends on the caller's commit.
            Comando.Transaction = FbTransacao
            Comando.ExecuteNonQuery()
        Catch ex As FbException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally
            ' As in _incluir, only the command is released here. The connection and the
            ' transaction stay with the caller.
            Comando.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Responsavel por excluir o registro do AReceber
    ''' </summary>
    ''' <param name="Conexao">Conexão com o Banco de Dados</param>
    Private Sub _excluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef CODRCB As Integer) Implements IAReceberEnvia._excluir

        ' The builder only declares @CODRCB, so the value is set on the next line. Unlike
        ' _alterar, a CODRCB of 0 is sent as 0 here, not as DBNull.
        Dim Comando As FbCommand = _consultarComandoExcluir(Conexao, CODRCB)
        Comando.Parameters("@CODRCB").Value = CODRCB

        Try
            Comando.Transaction = FbTransacao
            ' The delete runs in the caller's transaction and is only permanent once the caller
            ' commits.
            Comando.ExecuteNonQuery()
        Catch ex As FbException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally
            ' The command is disposed whether or not the delete succeeded.
            Comando.Dispose()
        End Try

    End Sub

#End Region

#Region "Metodos de Comando"

    ''' <summary>
    ''' Each parameter is declared with a size and a source column named like the parameter, for
    ''' example OBS 300, QUITADA 1, TIPODOC 25 and CHAVE 14. The names must match the placeholders
    ''' in the insert SQL and the keys that _incluir indexes by.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef Conexao As FbConnection) As FbCommand
        Dim SQL As String = AReceberEnviaDALSQLFirebird._consultarSQLInsert()
        Dim Comando As New FbCommand(SQL, Conexao)

        ' The parameters get no values here. _incluir assigns every one of them, and a parameter
        ' left without a value would reach Firebird unset.
        Comando.Parameters.Add("@CODRCB", SqlDbType.Int, 10, "CODRCB")
        Comando.Parameters.Add("@DUPLICATA", SqlDbType.NVarChar, 20, "DUPLICATA")
        Comando.Parameters.Add("@NROCUPOM", SqlDbType.NVarChar, 20, "NROCUPOM")
        Comando.Parameters.Add("@DOCNF", SqlDbType.NVarChar, 20, "DOCNF")
        Comando.Parameters.Add("@OBS", SqlDbType.NVarChar, 300, "OBS")
        Comando.Parameters.Add("@DTVENDA", SqlDbType.DateTime, 15, "DTVENDA")
        Comando.Parameters.Add("@CODVENDEDOR", SqlDbType.Int, 10, "CODVENDEDOR")
        Comando.Parameters.Add("@CODCOBRADOR", SqlDbType.Int, 10, "CODCOBRADOR")
        Comando.Parameters.Add("@CODOPERADOR", SqlDbType.Int, 10, "CODOPERADOR")
        Comando.Parameters.Add("@CODPARCEIRO", SqlDbType.Int, 10, "CODPARCEIRO")
        Comando.Parameters.Add("@QUITADA", SqlDbType.NVarChar, 1, "QUITADA")
        Comando.Parameters.Add("@LOGADO", SqlDbType.NVarChar, 20, "LOGADO")
        Comando.Parameters.Add("@NROPEDIDO", SqlDbType.NVarChar, 20, "NROPEDIDO")
        Comando.Parameters.Add("@CODEMPRESA", SqlDbType.Int, 10, "CODEMPRESA")
        Comando.Parameters.Add("@GERADO", SqlDbType.NVarChar, 10, "GERADO")
        Comando.Parameters.Add("@VALOR", SqlDbType.Decimal, 15, "VALOR")
        Comando.Parameters.Add("@TXJUROS", SqlDbType.Decimal, 15, "TXJUROS")
        Comando.Parameters.Add("@DTVENC", SqlDbType.DateTime, 15, "DTVENC")
        Comando.Parameters.Add("@TIPODOC", SqlDbType.NVarChar, 25, "TIPODOC")
        Comando.Parameters.Add("@NRODUP", SqlDbType.Int, 10, "NRODUP")
        Comando.Parameters.Add("@CODPDV", SqlDbType.Int, 10, "CODPDV")
        Comando.Parameters.Add("@IDPGTO", SqlDbType.Int, 10, "IDPGTO")
        Comando.Parameters.Add("@CHAVE", SqlDbType.NVarChar, 14, "CHAVE")

        Return Comando
    End Function

    Private Function _consultarComandoAtualizar(ByRef Conexao As FbConnection) As FbCommand
        Dim SQL As String = AReceberEnviaDALSQLFirebird._consultarSQLUpdate()
        Dim Comando As New FbCommand(SQL, Conexao)

        Comando.Parameters.Add("@CODRCB", SqlDbType.Int, 10, "CODRCB")
        Comando.Parameters.Add("@DUPLICATA", SqlDbType.NVarChar, 20, "DUPLICATA")
        Comando.Parameters.Add("@NROCUPOM", SqlDbType.NVarChar, 20, "NROCUPOM")
        Comando.Parameters.Add("@DOCNF", SqlDbType.NVarChar, 20, "DOCNF")
        Comando.Parameters.Add("@OBS", SqlDbType.NVarChar, 300, "OBS")
        Comando.Parameters.Add("@DTVENDA", SqlDbType.DateTime, 15, "DTVENDA")
        Comando.Parameters.Add("@CODVENDEDOR", SqlDbType.Int, 10, "CODVENDEDOR")
        Comando.Parameters.Add("@CODCOBRADOR", SqlDbType.Int, 10, "CODCOBRADOR")
        Comando.Parameters.Add("@CODOPERADOR", SqlDbType.Int, 10, "CODOPERADOR")
        Comando.Parameters.Add("@CODPARCEIRO", SqlDbType.Int, 10, "CODPARCEIRO")
        Comando.Parameters.Add("@QUITADA", SqlDbType.NVarChar, 1, "QUITADA")
        Comando.Parameters.Add("@LOGADO", SqlDbType.NVarChar, 20, "LOGADO")
        Comando.Parameters.Add("@NROPEDIDO", SqlDbType.NVarChar, 20, "NROPEDIDO")
        Comando.Parameters.Add("@CODEMPRESA", SqlDbType.Int, 10, "CODEMPRESA")
        Comando.Parameters.Add("@GERADO", SqlDbType.NVarChar, 10, "GERADO")
        Comando.Parameters.Add("@VALOR", SqlDbType.Decimal, 15, "VALOR")
        Comando.Parameters.Add("@TXJUROS", SqlDbType.Decimal, 15, "TXJUROS")
        ' This is the only declaration that differs from _consultarComandoIncluir, so both
        ' builders must be edited together when a column is added or renamed.
        Comando.Parameters.Add("@DTVENC", SqlDbType.Date, 15, "DTVENC")
        Comando.Parameters.Add("@TIPODOC", SqlDbType.NVarChar, 25, "TIPODOC")
        Comando.Parameters.Add("@NRODUP", SqlDbType.Int, 10, "NRODUP")
        Comando.Parameters.Add("@CODPDV", SqlDbType.Int, 10, "CODPDV")
        Comando.Parameters.Add("@IDPGTO", SqlDbType.Int, 10, "IDPGTO")
        Comando.Parameters.Add("@CHAVE", SqlDbType.NVarChar, 14, "CHAVE")

        Return Comando
    End Function

    Private Function _consultarComandoExcluir(ByRef Conexao As FbConnection, ByRef CODRCB As Integer) As FbCommand
        Dim SQL As String = AReceberEnviaDALSQLFirebird._consultarSQLDelete()
        Dim Comando As New FbCommand(SQL, Conexao)

        Comando.Parameters.Add("@CODRCB", SqlDbType.Int, 10, "CODRCB")

        Return Comando
    End Function

#End Region

#End Region

End Class
