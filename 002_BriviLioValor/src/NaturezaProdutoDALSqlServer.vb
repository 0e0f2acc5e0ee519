' Moves product nature records between NaturezaProdutoBO objects and SQL Server, and runs the
' checksum update and validation queries kept beside them. No state is kept between calls: each
' method makes a new SqlCommand on BDados.Conexao, from SQL text supplied by NaturezaProdutoDALSQL
' or from one of the private builders at the bottom. Those builders declare typed, empty
' parameters that the calling method then fills by name. Readers come back open to the caller,
' scalar results are converted to Boolean, Integer or String here, and writes run through
' ExecuteNonQuery. The insert and update fill blocks, their two builders and the SQL text form one
' set that must stay in step, name for name.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Reads and writes product fiscal natures (tax operation types and their CFOP codes) through SQL
''' Server. It also keeps and checks the per-record and per-table checksums used for fiscal
''' certification. Every method runs on the connection held by the BancoDeDados it is given, so any
''' transaction on that connection covers these commands too. The SQL text comes from
''' NaturezaProdutoDALSQL, and the parameter names used here must match the placeholders in that
''' text.
''' </summary>
Public Class NaturezaProdutoDALSqlServer
    Implements INaturezaProdutoDAL

#Region " CRUD e Metodos "

    ''' <summary>
    ''' Lists natures, optionally filtered by code and/or name. A code of 0 and a blank name both
    ''' mean "no filter". NmNatureza must not be Nothing, because Trim is called on it; leave the
    ''' default "" in place when no name filter is wanted.
    ''' </summary>
    Private Function INaturezaProdutoDAL__consultar(ByRef BDados As BancoDeDados, Optional ByVal CdNatureza As Integer = 0, Optional ByVal NmNatureza As String = "") As System.Data.Common.DbDataReader Implements INaturezaProdutoDAL._consultar
        Dim Sql As String
        Dim objSqlCmd As SqlCommand
        ' The SQL builder receives the same two arguments that decide below which parameters get
        ' added. Its placeholders must follow the same rule, or SQL Server rejects the command
        ' with an undeclared-variable error.
        Sql = NaturezaProdutoDALSQL._consultarSQLSelect(CdNatureza, NmNatureza)
        ' The connection behind BDados must already be open when ExecuteReader runs further down,
        ' because nothing here opens it. A closed connection raises InvalidOperationException,
        ' which is not a SqlException, so it leaves through the second Catch without the
        ' ExecuteSqlException wrapper.
        objSqlCmd = New SqlCommand(Sql, BDados.Conexao)
        ' The parameter is added only for a non-zero code, matching the SQL built above for a code
        ' filter.
        If CdNatureza <> 0 Then
            With objSqlCmd
                ' The select-side queries use the name @CdNatureza, without the underscore that
                ' the insert, update, delete and checksum commands use in @Cd_Natureza. Each SQL
                ' text has to use the form that its own method adds.
                .Parameters.Add("@CdNatureza", SqlDbType.Int)
                .Parameters("@CdNatureza").Value = CdNatureza
            End With
        End If
        ' A name made only of spaces counts as no filter. The value sent is the untrimmed name.
        If NmNatureza.Trim <> "" Then
            With objSqlCmd
                ' No size is given, so SqlClient sizes the parameter from the value itself. Unlike
                ' the 30-character @Nm_Natureza of the write commands, a long search name is sent
                ' whole.
                .Parameters.Add("@NmNatureza", SqlDbType.VarChar)
                .Parameters("@NmNatureza").Value = NmNatureza
            End With
        End If


        ' Only the execution is guarded. Anything that fails earlier, such as Trim on a Nothing
        ' name or the SQL builder itself, surfaces as its own exception type rather than as
        ' ExecuteSqlException.
        Try
            ' The open reader is returned to the caller, who owns it and must close it. While it
            ' stays open, the connection cannot run another command unless multiple active result
            ' sets are enabled.
            Return objSqlCmd.ExecuteReader()
        Catch ex As SqlException
            ' A SqlException is wrapped in ExecuteSqlException along with the command, and the
            ' original is kept as the inner exception. Every method in this class follows this
            ' pattern.
            Throw New ExecuteSqlException(MergeSqlEParametro(objSqlCmd, ex), ex)
        Catch ex As Exception
            ' The exception is rethrown as it is, without wrapping. Callers therefore have to be
            ' ready for both ExecuteSqlException and ordinary exceptions, such as
            ' InvalidOperationException when a reader is already open on the same connection.
            Throw ex
        End Try
    End Function

    Private Function INaturezaProdutoDAL_Obter(ByRef BDados As BancoDeDados, ByRef CdNatureza As Integer) As System.Data.Common.DbDataReader Implements INaturezaProdutoDAL._obter
        Dim Sql As String
        Dim objSqlCmd As SqlCommand
        Sql = NaturezaProdutoDALSQL._obterSQLSelect(CdNatureza)
        objSqlCmd = New SqlCommand(Sql, BDados.Conexao)
        ' Example: a code of 12 sends @CdNatureza = 12. A code of 0 sends the command with an
        ' empty parameter collection, so the text returned for 0 cannot mention @CdNatureza.
        If CdNatureza <> 0 Then
            With objSqlCmd
                .Parameters.Add("@CdNatureza", SqlDbType.Int)
                .Parameters("@CdNatureza").Value = CdNatureza
            End With
        End If

        Try
            ' No CommandBehavior is passed, so closing the returned reader leaves the connection
            ' open for later commands. The command object is not disposed here.
            Return objSqlCmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(objSqlCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one nature. Each value is copied from the BO into the parameters declared by
    ''' _consultarComandoIncluir. A name missing from that list makes the indexer throw before
    ''' anything reaches the database.
    ''' </summary>
    Private Sub INaturezaProdutoDAL_Incluir(ByRef BDados As BancoDeDados, ByRef NaturezaProdutoBO As NaturezaProdutoBO) Implements INaturezaProdutoDAL._incluir
        ' Typed DbCommand so the fill block below uses only the provider-neutral parameter
        ' indexer. The object is the SqlCommand made by _consultarComandoIncluir.
        Dim Cmd As DbCommand
        ' A new command is built on every call, so no parameter values carry over from an earlier
        ' insert.
        Cmd = Me._consultarComandoIncluir(BDados.Conexao)

        ' Every parameter the builder declared gets a value in this block, either the BO value or
        ' DBNull. A parameter left with Value = Nothing would not be sent at all, and SQL Server
        ' would reject the statement for a parameter it expects but was not supplied.
        ' Convert.DBNull is what makes SqlClient send an explicit NULL.
        With NaturezaProdutoBO
            ' Integer CFOP fields are tested as Booleans: any non-zero value is sent, and 0 is
            ' stored as NULL. For example, 5927 is written as 5927, while 0 leaves the column
            ' empty.
            If .CdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao Then Cmd.Parameters("@Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao").Value = .CdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao Else Cmd.Parameters("@Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao").Value = Convert.DBNull
            ' String CFOP fields become NULL only when they are Nothing. An empty string is sent
            ' as an empty string, not NULL.
            If Not .CdCFOPCompraConsumoEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPCompraConsumoEstadual").Value = .CdCFOPCompraConsumoEstadual Else Cmd.Parameters("@Cd_CFOPCompraConsumoEstadual").Value = Convert.DBNull
            If Not .CdCFOPCompraConsumoInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPCompraConsumoInterestadual").Value = .CdCFOPCompraConsumoInterestadual Else Cmd.Parameters("@Cd_CFOPCompraConsumoInterestadual").Value = Convert.DBNull
            ' Example: -1 is non-zero, so it is written as -1 rather than NULL. Only an exact 0
            ' becomes NULL.
            If .CdCFOPCompraDeBemParaAtivoImobilizadoEstadual Then Cmd.Parameters("@Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual").Value = .CdCFOPCompraDeBemParaAtivoImobilizadoEstadual Else Cmd.Parameters("@Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual").Value = Convert.DBNull
            ' This field uses an explicit <> 0 test, but the result is the same as the Boolean
            ' tests: only 0 maps to NULL.
            If .CdCFOPCompraDeBemParaAtivoImobilizadoInterestadual <> 0 Then Cmd.Parameters("@Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual").Value = .CdCFOPCompraDeBemParaAtivoImobilizadoInterestadual Else Cmd.Parameters("@Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual").Value = Convert.DBNull
            ' Sent as VarChar text, so a value such as "0102" keeps its leading zero, which an Int
            ' parameter would drop to 102.
            If Not .CdCFOPCompraEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPCompraEstadual").Value = .CdCFOPCompraEstadual Else Cmd.Parameters("@Cd_CFOPCompraEstadual").Value = Convert.DBNull
            If Not .CdCFOPCompraInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPCompraInterestadual").Value = .CdCFOPCompraInterestadual Else Cmd.Parameters("@Cd_CFOPCompraInterestadual").Value = Convert.DBNull
            ' IsNot Nothing is the same test as the Not ... Is Nothing form on the neighbouring
            ' lines, and the two spellings behave identically here.
            If .CdCFOPCompRemessaConsertoInterestadual IsNot Nothing Then Cmd.Parameters("@Cd_CFOPCompRemessaConsertoInterestadual").Value = .CdCFOPCompRemessaConsertoInterestadual Else Cmd.Parameters("@Cd_CFOPCompRemessaConsertoInterestadual").Value = Convert.DBNull
            ' Because 0 stands for "no value" in these integer fields, the number 0 itself can
            ' never be stored in such a column through this method. It always becomes NULL.
            If .CdCFOPDevolucaoConsignacaoEstadual Then Cmd.Parameters("@Cd_CFOPDevolucaoConsignacaoEstadual").Value = .CdCFOPDevolucaoConsignacaoEstadual Else Cmd.Parameters("@Cd_CFOPDevolucaoConsignacaoEstadual").Value = Convert.DBNull
            ' The parameter name is looked up as a string and must match the builder's declaration
            ' exactly, Intestadual included. SqlParameterCollection raises
            ' IndexOutOfRangeException for a name it does not hold, before any command is sent.
            If .CdCFOPDevolucaoConsignacaoIntestadual Then Cmd.Parameters("@Cd_CFOPDevolucaoConsignacaoIntestadual").Value = .CdCFOPDevolucaoConsignacaoIntestadual Else Cmd.Parameters("@Cd_CFOPDevolucaoConsignacaoIntestadual").Value = Convert.DBNull
            If Not .CdCFOPDevolucaoEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPDevolucaoEstadual").Value = .CdCFOPDevolucaoEstadual Else Cmd.Parameters("@Cd_CFOPDevolucaoEstadual").Value = Convert.DBNull
            If Not .CdCFOPDevolucaoInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPDevolucaoInterestadual").Value = .CdCFOPDevolucaoInterestadual Else Cmd.Parameters("@Cd_CFOPDevolucaoInterestadual").Value = Convert.DBNull
            If Not .CdCFOPDevolucaoRemessaGarantiaEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPDevolucaoRemessaGarantiaEstadual").Value = .CdCFOPDevolucaoRemessaGarantiaEstadual Else Cmd.Parameters("@Cd_CFOPDevolucaoRemessaGarantiaEstadual").Value = Convert.DBNull
            If Not .CdCFOPDevolucaoRemessaGarantiaInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPDevolucaoRemessaGarantiaInterestadual").Value = .CdCFOPDevolucaoRemessaGarantiaInterestadual Else Cmd.Parameters("@Cd_CFOPDevolucaoRemessaGarantiaInterestadual").Value = Convert.DBNull
            If Not .CdCFOPEntradaBonificacaoDoacaoBrindeEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual").Value = .CdCFOPEntradaBonificacaoDoacaoBrindeEstadual Else Cmd.Parameters("@Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual").Value = Convert.DBNull
            If Not .CdCFOPEntradaBonificacaoDoacaoBrindeInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual").Value = .CdCFOPEntradaBonificacaoDoacaoBrindeInterestadual Else Cmd.Parameters("@Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual").Value = Convert.DBNull
            If Not .CdCFOPNotaCupomEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPNotaCupomEstadual").Value = .CdCFOPNotaCupomEstadual Else Cmd.Parameters("@Cd_CFOPNotaCupomEstadual").Value = Convert.DBNull
            If Not .CdCFOPNotaCupomInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPNotaCupomInterestadual").Value = .CdCFOPNotaCupomInterestadual Else Cmd.Parameters("@Cd_CFOPNotaCupomInterestadual").Value = Convert.DBNull
            If .CdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual Then Cmd.Parameters("@Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual").Value = .CdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual Else Cmd.Parameters("@Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual").Value = Convert.DBNull
            If .CdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual Then Cmd.Parameters("@Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual").Value = .CdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual Else Cmd.Parameters("@Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual").Value = Convert.DBNull
            If Not .CdCFOPRemessaConsertoEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPRemessaConsertoEstadual").Value = .CdCFOPRemessaConsertoEstadual Else Cmd.Parameters("@Cd_CFOPRemessaConsertoEstadual").Value = Convert.DBNull
            If .CdCFOPRemessaConsertoInterestadual IsNot Nothing Then Cmd.Parameters("@Cd_CFOPRemessaConsertoInterestadual").Value = .CdCFOPRemessaConsertoInterestadual Else Cmd.Parameters("@Cd_CFOPRemessaConsertoInterestadual").Value = Convert.DBNull
            If .CdCFOPRemessaConsignacaoEstadual Then Cmd.Parameters("@Cd_CFOPRemessaConsignacaoEstadual").Value = .CdCFOPRemessaConsignacaoEstadual Else Cmd.Parameters("@Cd_CFOPRemessaConsignacaoEstadual").Value = Convert.DBNull
            If .CdCFOPRemessaConsignacaoIntestadual Then Cmd.Parameters("@Cd_CFOPRemessaConsignacaoIntestadual").Value = .CdCFOPRemessaConsignacaoIntestadual Else Cmd.Parameters("@Cd_CFOPRemessaConsignacaoIntestadual").Value = Convert.DBNull
            If .CdCFOPRemessaDeBemPorComodatoEstadual Then Cmd.Parameters("@Cd_CFOPRemessaDeBemPorComodatoEstadual").Value = .CdCFOPRemessaDeBemPorComodatoEstadual Else Cmd.Parameters("@Cd_CFOPRemessaDeBemPorComodatoEstadual").Value = Convert.DBNull
            If .CdCFOPRemessaDeBemPorComodatoInterestadual Then Cmd.Parameters("@Cd_CFOPRemessaDeBemPorComodatoInterestadual").Value = .CdCFOPRemessaDeBemPorComodatoInterestadual Else Cmd.Parameters("@Cd_CFOPRemessaDeBemPorComodatoInterestadual").Value = Convert.DBNull
            If Not .CdCFOPSimplesRemessaEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPSimplesRemessaEstadual").Value = .CdCFOPSimplesRemessaEstadual Else Cmd.Parameters("@Cd_CFOPSimplesRemessaEstadual").Value = Convert.DBNull
            If Not .CdCFOPSimplesRemessaInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPSimplesRemessaInterestadual").Value = .CdCFOPSimplesRemessaInterestadual Else Cmd.Parameters("@Cd_CFOPSimplesRemessaInterestadual").Value = Convert.DBNull
            If Not .CdCFOPTransferenciaEntreFiliaisEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPTransferenciaEntreFiliaisEstadual").Value = .CdCFOPTransferenciaEntreFiliaisEstadual Else Cmd.Parameters("@Cd_CFOPTransferenciaEntreFiliaisEstadual").Value = Convert.DBNull
            If Not .CdCFOPTransferenciaEntreFiliaisInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPTransferenciaEntreFiliaisInterestadual").Value = .CdCFOPTransferenciaEntreFiliaisInterestadual Else Cmd.Parameters("@Cd_CFOPTransferenciaEntreFiliaisInterestadual").Value = Convert.DBNull
            If Not .CdCFOPTrocaProdutoEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPTrocaProdutoEstadual").Value = .CdCFOPTrocaProdutoEstadual Else Cmd.Parameters("@Cd_CFOPTrocaProdutoEstadual").Value = Convert.DBNull
            If Not .CdCFOPTrocaProdutoInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPTrocaProdutoInterestadual").Value = .CdCFOPTrocaProdutoInterestadual Else Cmd.Parameters("@Cd_CFOPTrocaProdutoInterestadual").Value = Convert.DBNull
            If .CdCFOPVendaAntecipadaEstadual Then Cmd.Parameters("@Cd_CFOPVendaAntecipadaEstadual").Value = .CdCFOPVendaAntecipadaEstadual Else Cmd.Parameters("@Cd_CFOPVendaAntecipadaEstadual").Value = Convert.DBNull
            If .CdCFOPVendaAntecipadaInterestadual Then Cmd.Parameters("@Cd_CFOPVendaAntecipadaInterestadual").Value = .CdCFOPVendaAntecipadaInterestadual Else Cmd.Parameters("@Cd_CFOPVendaAntecipadaInterestadual").Value = Convert.DBNull
            If Not .CdCFOPVendaEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPVendaEstadual").Value = .CdCFOPVendaEstadual Else Cmd.Parameters("@Cd_CFOPVendaEstadual").Value = Convert.DBNull
            If Not .CdCFOPVendaInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPVendaInterestadual").Value = .CdCFOPVendaInterestadual Else Cmd.Parameters("@Cd_CFOPVendaInterestadual").Value = Convert.DBNull
            ' The Comp-prefixed fields follow the same Nothing-to-NULL rule and use the same
            ' 4-character VarChar parameters as the plain CFOP strings above.
            If Not .CdCompCFOPCompraEstadual Is Nothing Then Cmd.Parameters("@Cd_CompCFOPCompraEstadual").Value = .CdCompCFOPCompraEstadual Else Cmd.Parameters("@Cd_CompCFOPCompraEstadual").Value = Convert.DBNull
            If Not .CdCompCFOPCompraInterestadual Is Nothing Then Cmd.Parameters("@Cd_CompCFOPCompraInterestadual").Value = .CdCompCFOPCompraInterestadual Else Cmd.Parameters("@Cd_CompCFOPCompraInterestadual").Value = Convert.DBNull
            If Not .CdCompCFOPDevolucaoEstadual Is Nothing Then Cmd.Parameters("@Cd_CompCFOPDevolucaoEstadual").Value = .CdCompCFOPDevolucaoEstadual Else Cmd.Parameters("@Cd_CompCFOPDevolucaoEstadual").Value = Convert.DBNull
            If Not .CdCompCFOPDevolucaoInterestadual Is Nothing Then Cmd.Parameters("@Cd_CompCFOPDevolucaoInterestadual").Value = .CdCompCFOPDevolucaoInterestadual Else Cmd.Parameters("@Cd_CompCFOPDevolucaoInterestadual").Value = Convert.DBNull
            If Not .CdCompCFOPNotaCupomEstadual Is Nothing Then Cmd.Parameters("@Cd_CompCFOPNotaCupomEstadual").Value = .CdCompCFOPNotaCupomEstadual Else Cmd.Parameters("@Cd_CompCFOPNotaCupomEstadual").Value = Convert.DBNull
            If Not .CdCompCFOPNotaCupomInterestadual Is Nothing Then Cmd.Parameters("@Cd_CompCFOPNotaCupomInterestadual").Value = .CdCompCFOPNotaCupomInterestadual Else Cmd.Parameters("@Cd_CompCFOPNotaCupomInterestadual").Value = Convert.DBNull
            If Not .CdCompCFOPRemessaConsertoEstadual Is Nothing Then Cmd.Parameters("@Cd_CompCFOPRemessaConsertoEstadual").Value = .CdCompCFOPRemessaConsertoEstadual Else Cmd.Parameters("@Cd_CompCFOPRemessaConsertoEstadual").Value = Convert.DBNull
            If Not .CdCompCFOPSimplesRemessaEstadual Is Nothing Then Cmd.Parameters("@Cd_CompCFOPSimplesRemessaEstadual").Value = .CdCompCFOPSimplesRemessaEstadual Else Cmd.Parameters("@Cd_CompCFOPSimplesRemessaEstadual").Value = Convert.DBNull
            If Not .CdCompCFOPSimplesRemessaInterestadual Is Nothing Then Cmd.Parameters("@Cd_CompCFOPSimplesRemessaInterestadual").Value = .CdCompCFOPSimplesRemessaInterestadual Else Cmd.Parameters("@Cd_CompCFOPSimplesRemessaInterestadual").Value = Convert.DBNull
            If Not .CdCompCFOPVendaEstadual Is Nothing Then Cmd.Parameters("@Cd_CompCFOPVendaEstadual").Value = .CdCompCFOPVendaEstadual Else Cmd.Parameters("@Cd_CompCFOPVendaEstadual").Value = Convert.DBNull
            If Not .CdCompCFOPVendaInterestadual Is Nothing Then Cmd.Parameters("@Cd_CompCFOPVendaInterestadual").Value = .CdCompCFOPVendaInterestadual Else Cmd.Parameters("@Cd_CompCFOPVendaInterestadual").Value = Convert.DBNull
            ' A key of 0 is sent as NULL, so the key must already be set on the BO before the
            ' insert.
            If .CdNatureza Then Cmd.Parameters("@Cd_Natureza").Value = .CdNatureza Else Cmd.Parameters("@Cd_Natureza").Value = Convert.DBNull
            ' Only a DBNull value is stored as NULL. False and any other value are written as
            ' given.
            If Not IsDBNull(.IcDestacarIcmsST) Then Cmd.Parameters("@Ic_DestacarIcmsST").Value = .IcDestacarIcmsST Else Cmd.Parameters("@Ic_DestacarIcmsST").Value = Convert.DBNull
            ' The Bit parameter turns a Boolean True into 1 and False into 0 in the column.
            If Not IsDBNull(.IcSincronizado) Then Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            ' The name goes through a VarChar(30) parameter, so anything past 30 characters is cut
            ' off before it reaches the table.
            If Not .NmNatureza Is Nothing Then Cmd.Parameters("@Nm_Natureza").Value = .NmNatureza Else Cmd.Parameters("@Nm_Natureza").Value = Convert.DBNull
            ' Sent through a 4-character VarChar like the CFOP strings, so text longer than 4
            ' characters is cut to its first 4.
            If Not .NoSitTributaria Is Nothing Then Cmd.Parameters("@No_SitTributaria").Value = .NoSitTributaria Else Cmd.Parameters("@No_SitTributaria").Value = Convert.DBNull
            ' The comodato pair is the last thing the insert fills. The ten fields that
            ' INaturezaProdutoDAL_Alterar writes after this point have no parameter in the insert
            ' command, so a new record gets no value for them from this method.
            If Not .CdCFOPComodatoEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPComodatoEstadual").Value = .CdCFOPComodatoEstadual Else Cmd.Parameters("@Cd_CFOPComodatoEstadual").Value = Convert.DBNull
            If Not .CdCFOPComodatoInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPComodatoInterestadual").Value = .CdCFOPComodatoInterestadual Else Cmd.Parameters("@Cd_CFOPComodatoInterestadual").Value = Convert.DBNull
        End With

        ' Only the execution is inside the Try. A wrong parameter name in the fill block above
        ' raises its exception before this point and is not wrapped in ExecuteSqlException.
        Try
            ' The row count returned by ExecuteNonQuery is discarded. If the table refuses the
            ' row, for instance on a key already in use, the refusal arrives as a SqlException and
            ' is wrapped below together with the command.
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates one nature, using the same null rules as the insert: 0 becomes NULL for integer
    ''' codes, Nothing becomes NULL for strings, and DBNull becomes NULL for flags. Any change to
    ''' one of these blocks has to be made in both, and in both command builders.
    ''' </summary>
    Private Sub INaturezaProdutoDAL_Alterar(ByRef BDados As BancoDeDados, ByRef NaturezaProdutoBO As NaturezaProdutoBO) Implements INaturezaProdutoDAL._alterar
        Dim Cmd As DbCommand
        ' The update command declares the same parameter names as the insert. This block depends
        ' on that, because it fills every one of them.
        Cmd = Me._consultarComandoAtualizar(BDados.Conexao)

        ' Identical to the insert block down to the comodato pair, then followed by ten fields
        ' that only the update command declares. Each block fills the parameters of its own
        ' builder by name, so a field added to one must be added to the other with the same null
        ' rule.
        With NaturezaProdutoBO
            If .CdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao Then Cmd.Parameters("@Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao").Value = .CdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao Else Cmd.Parameters("@Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao").Value = Convert.DBNull
            If Not .CdCFOPCompraConsumoEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPCompraConsumoEstadual").Value = .CdCFOPCompraConsumoEstadual Else Cmd.Parameters("@Cd_CFOPCompraConsumoEstadual").Value = Convert.DBNull
            If Not .CdCFOPCompraConsumoInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPCompraConsumoInterestadual").Value = .CdCFOPCompraConsumoInterestadual Else Cmd.Parameters("@Cd_CFOPCompraConsumoInterestadual").Value = Convert.DBNull
            If .CdCFOPCompraDeBemParaAtivoImobilizadoEstadual Then Cmd.Parameters("@Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual").Value = .CdCFOPCompraDeBemParaAtivoImobilizadoEstadual Else Cmd.Parameters("@Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual").Value = Convert.DBNull
            If .CdCFOPCompraDeBemParaAtivoImobilizadoInterestadual <> 0 Then Cmd.Parameters("@Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual").Value = .CdCFOPCompraDeBemParaAtivoImobilizadoInterestadual Else Cmd.Parameters("@Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual").Value = Convert.DBNull
            If Not .CdCFOPCompraEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPCompraEstadual").Value = .CdCFOPCompraEstadual Else Cmd.Parameters("@Cd_CFOPCompraEstadual").Value = Convert.DBNull
            If Not .CdCFOPCompraInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPCompraInterestadual").Value = .CdCFOPCompraInterestadual Else Cmd.Parameters("@Cd_CFOPCompraInterestadual").Value = Convert.DBNull
            If .CdCFOPCompRemessaConsertoInterestadual IsNot Nothing Then Cmd.Parameters("@Cd_CFOPCompRemessaConsertoInterestadual").Value = .CdCFOPCompRemessaConsertoInterestadual Else Cmd.Parameters("@Cd_CFOPCompRemessaConsertoInterestadual").Value = Convert.DBNull
            If .CdCFOPDevolucaoConsignacaoEstadual Then Cmd.Parameters("@Cd_CFOPDevolucaoConsignacaoEstadual").Value = .CdCFOPDevolucaoConsignacaoEstadual Else Cmd.Parameters("@Cd_CFOPDevolucaoConsignacaoEstadual").Value = Convert.DBNull
            If .CdCFOPDevolucaoConsignacaoIntestadual Then Cmd.Parameters("@Cd_CFOPDevolucaoConsignacaoIntestadual").Value = .CdCFOPDevolucaoConsignacaoIntestadual Else Cmd.Parameters("@Cd_CFOPDevolucaoConsignacaoIntestadual").Value = Convert.DBNull
            If Not .CdCFOPDevolucaoEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPDevolucaoEstadual").Value = .CdCFOPDevolucaoEstadual Else Cmd.Parameters("@Cd_CFOPDevolucaoEstadual").Value = Convert.DBNull
            If Not .CdCFOPDevolucaoInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPDevolucaoInterestadual").Value = .CdCFOPDevolucaoInterestadual Else Cmd.Parameters("@Cd_CFOPDevolucaoInterestadual").Value = Convert.DBNull
            If Not .CdCFOPDevolucaoRemessaGarantiaEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPDevolucaoRemessaGarantiaEstadual").Value = .CdCFOPDevolucaoRemessaGarantiaEstadual Else Cmd.Parameters("@Cd_CFOPDevolucaoRemessaGarantiaEstadual").Value = Convert.DBNull
            If Not .CdCFOPDevolucaoRemessaGarantiaInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPDevolucaoRemessaGarantiaInterestadual").Value = .CdCFOPDevolucaoRemessaGarantiaInterestadual Else Cmd.Parameters("@Cd_CFOPDevolucaoRemessaGarantiaInterestadual").Value = Convert.DBNull
            If Not .CdCFOPEntradaBonificacaoDoacaoBrindeEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual").Value = .CdCFOPEntradaBonificacaoDoacaoBrindeEstadual Else Cmd.Parameters("@Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual").Value = Convert.DBNull
            If Not .CdCFOPEntradaBonificacaoDoacaoBrindeInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual").Value = .CdCFOPEntradaBonificacaoDoacaoBrindeInterestadual Else Cmd.Parameters("@Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual").Value = Convert.DBNull
            If Not .CdCFOPNotaCupomEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPNotaCupomEstadual").Value = .CdCFOPNotaCupomEstadual Else Cmd.Parameters("@Cd_CFOPNotaCupomEstadual").Value = Convert.DBNull
            If Not .CdCFOPNotaCupomInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPNotaCupomInterestadual").Value = .CdCFOPNotaCupomInterestadual Else Cmd.Parameters("@Cd_CFOPNotaCupomInterestadual").Value = Convert.DBNull
            If .CdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual Then Cmd.Parameters("@Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual").Value = .CdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual Else Cmd.Parameters("@Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual").Value = Convert.DBNull
            If .CdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual Then Cmd.Parameters("@Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual").Value = .CdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual Else Cmd.Parameters("@Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual").Value = Convert.DBNull
            If Not .CdCFOPRemessaConsertoEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPRemessaConsertoEstadual").Value = .CdCFOPRemessaConsertoEstadual Else Cmd.Parameters("@Cd_CFOPRemessaConsertoEstadual").Value = Convert.DBNull
            If .CdCFOPRemessaConsertoInterestadual IsNot Nothing Then Cmd.Parameters("@Cd_CFOPRemessaConsertoInterestadual").Value = .CdCFOPRemessaConsertoInterestadual Else Cmd.Parameters("@Cd_CFOPRemessaConsertoInterestadual").Value = Convert.DBNull
            If .CdCFOPRemessaConsignacaoEstadual Then Cmd.Parameters("@Cd_CFOPRemessaConsignacaoEstadual").Value = .CdCFOPRemessaConsignacaoEstadual Else Cmd.Parameters("@Cd_CFOPRemessaConsignacaoEstadual").Value = Convert.DBNull
            If .CdCFOPRemessaConsignacaoIntestadual Then Cmd.Parameters("@Cd_CFOPRemessaConsignacaoIntestadual").Value = .CdCFOPRemessaConsignacaoIntestadual Else Cmd.Parameters("@Cd_CFOPRemessaConsignacaoIntestadual").Value = Convert.DBNull
            If .CdCFOPRemessaDeBemPorComodatoEstadual Then Cmd.Parameters("@Cd_CFOPRemessaDeBemPorComodatoEstadual").Value = .CdCFOPRemessaDeBemPorComodatoEstadual Else Cmd.Parameters("@Cd_CFOPRemessaDeBemPorComodatoEstadual").Value = Convert.DBNull
            If .CdCFOPRemessaDeBemPorComodatoInterestadual Then Cmd.Parameters("@Cd_CFOPRemessaDeBemPorComodatoInterestadual").Value = .CdCFOPRemessaDeBemPorComodatoInterestadual Else Cmd.Parameters("@Cd_CFOPRemessaDeBemPorComodatoInterestadual").Value = Convert.DBNull
            If Not .CdCFOPSimplesRemessaEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPSimplesRemessaEstadual").Value = .CdCFOPSimplesRemessaEstadual Else Cmd.Parameters("@Cd_CFOPSimplesRemessaEstadual").Value = Convert.DBNull
            If Not .CdCFOPSimplesRemessaInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPSimplesRemessaInterestadual").Value = .CdCFOPSimplesRemessaInterestadual Else Cmd.Parameters("@Cd_CFOPSimplesRemessaInterestadual").Value = Convert.DBNull
            If Not .CdCFOPTransferenciaEntreFiliaisEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPTransferenciaEntreFiliaisEstadual").Value = .CdCFOPTransferenciaEntreFiliaisEstadual Else Cmd.Parameters("@Cd_CFOPTransferenciaEntreFiliaisEstadual").Value = Convert.DBNull
            If Not .CdCFOPTransferenciaEntreFiliaisInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPTransferenciaEntreFiliaisInterestadual").Value = .CdCFOPTransferenciaEntreFiliaisInterestadual Else Cmd.Parameters("@Cd_CFOPTransferenciaEntreFiliaisInterestadual").Value = Convert.DBNull
            If Not .CdCFOPTrocaProdutoEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPTrocaProdutoEstadual").Value = .CdCFOPTrocaProdutoEstadual Else Cmd.Parameters("@Cd_CFOPTrocaProdutoEstadual").Value = Convert.DBNull
            If Not .CdCFOPTrocaProdutoInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPTrocaProdutoInterestadual").Value = .CdCFOPTrocaProdutoInterestadual Else Cmd.Parameters("@Cd_CFOPTrocaProdutoInterestadual").Value = Convert.DBNull
            If .CdCFOPVendaAntecipadaEstadual Then Cmd.Parameters("@Cd_CFOPVendaAntecipadaEstadual").Value = .CdCFOPVendaAntecipadaEstadual Else Cmd.Parameters("@Cd_CFOPVendaAntecipadaEstadual").Value = Convert.DBNull
            If .CdCFOPVendaAntecipadaInterestadual Then Cmd.Parameters("@Cd_CFOPVendaAntecipadaInterestadual").Value = .CdCFOPVendaAntecipadaInterestadual Else Cmd.Parameters("@Cd_CFOPVendaAntecipadaInterestadual").Value = Convert.DBNull
            If Not .CdCFOPVendaEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPVendaEstadual").Value = .CdCFOPVendaEstadual Else Cmd.Parameters("@Cd_CFOPVendaEstadual").Value = Convert.DBNull
            If Not .CdCFOPVendaInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPVendaInterestadual").Value = .CdCFOPVendaInterestadual Else Cmd.Parameters("@Cd_CFOPVendaInterestadual").Value = Convert.DBNull
            If Not .CdCompCFOPCompraEstadual Is Nothing Then Cmd.Parameters("@Cd_CompCFOPCompraEstadual").Value = .CdCompCFOPCompraEstadual Else Cmd.Parameters("@Cd_CompCFOPCompraEstadual").Value = Convert.DBNull
            If Not .CdCompCFOPCompraInterestadual Is Nothing Then Cmd.Parameters("@Cd_CompCFOPCompraInterestadual").Value = .CdCompCFOPCompraInterestadual Else Cmd.Parameters("@Cd_CompCFOPCompraInterestadual").Value = Convert.DBNull
            If Not .CdCompCFOPDevolucaoEstadual Is Nothing Then Cmd.Parameters("@Cd_CompCFOPDevolucaoEstadual").Value = .CdCompCFOPDevolucaoEstadual Else Cmd.Parameters("@Cd_CompCFOPDevolucaoEstadual").Value = Convert.DBNull
            If Not .CdCompCFOPDevolucaoInterestadual Is Nothing Then Cmd.Parameters("@Cd_CompCFOPDevolucaoInterestadual").Value = .CdCompCFOPDevolucaoInterestadual Else Cmd.Parameters("@Cd_CompCFOPDevolucaoInterestadual").Value = Convert.DBNull
            If Not .CdCompCFOPNotaCupomEstadual Is Nothing Then Cmd.Parameters("@Cd_CompCFOPNotaCupomEstadual").Value = .CdCompCFOPNotaCupomEstadual Else Cmd.Parameters("@Cd_CompCFOPNotaCupomEstadual").Value = Convert.DBNull
            If Not .CdCompCFOPNotaCupomInterestadual Is Nothing Then Cmd.Parameters("@Cd_CompCFOPNotaCupomInterestadual").Value = .CdCompCFOPNotaCupomInterestadual Else Cmd.Parameters("@Cd_CompCFOPNotaCupomInterestadual").Value = Convert.DBNull
            If Not .CdCompCFOPRemessaConsertoEstadual Is Nothing Then Cmd.Parameters("@Cd_CompCFOPRemessaConsertoEstadual").Value = .CdCompCFOPRemessaConsertoEstadual Else Cmd.Parameters("@Cd_CompCFOPRemessaConsertoEstadual").Value = Convert.DBNull
            If Not .CdCompCFOPSimplesRemessaEstadual Is Nothing Then Cmd.Parameters("@Cd_CompCFOPSimplesRemessaEstadual").Value = .CdCompCFOPSimplesRemessaEstadual Else Cmd.Parameters("@Cd_CompCFOPSimplesRemessaEstadual").Value = Convert.DBNull
            If Not .CdCompCFOPSimplesRemessaInterestadual Is Nothing Then Cmd.Parameters("@Cd_CompCFOPSimplesRemessaInterestadual").Value = .CdCompCFOPSimplesRemessaInterestadual Else Cmd.Parameters("@Cd_CompCFOPSimplesRemessaInterestadual").Value = Convert.DBNull
            If Not .CdCompCFOPVendaEstadual Is Nothing Then Cmd.Parameters("@Cd_CompCFOPVendaEstadual").Value = .CdCompCFOPVendaEstadual Else Cmd.Parameters("@Cd_CompCFOPVendaEstadual").Value = Convert.DBNull
            If Not .CdCompCFOPVendaInterestadual Is Nothing Then Cmd.Parameters("@Cd_CompCFOPVendaInterestadual").Value = .CdCompCFOPVendaInterestadual Else Cmd.Parameters("@Cd_CompCFOPVendaInterestadual").Value = Convert.DBNull
            ' @Cd_Natureza is the only value that identifies the row. If it is sent as NULL
            ' because CdNatureza is 0, no row can match a key comparison.
            If .CdNatureza Then Cmd.Parameters("@Cd_Natureza").Value = .CdNatureza Else Cmd.Parameters("@Cd_Natureza").Value = Convert.DBNull
            If Not IsDBNull(.IcDestacarIcmsST) Then Cmd.Parameters("@Ic_DestacarIcmsST").Value = .IcDestacarIcmsST Else Cmd.Parameters("@Ic_DestacarIcmsST").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If Not .NmNatureza Is Nothing Then Cmd.Parameters("@Nm_Natureza").Value = .NmNatureza Else Cmd.Parameters("@Nm_Natureza").Value = Convert.DBNull
            If Not .NoSitTributaria Is Nothing Then Cmd.Parameters("@No_SitTributaria").Value = .NoSitTributaria Else Cmd.Parameters("@No_SitTributaria").Value = Convert.DBNull
            If Not .CdCFOPComodatoEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPComodatoEstadual").Value = .CdCFOPComodatoEstadual Else Cmd.Parameters("@Cd_CFOPComodatoEstadual").Value = Convert.DBNull
            If Not .CdCFOPComodatoInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPComodatoInterestadual").Value = .CdCFOPComodatoInterestadual Else Cmd.Parameters("@Cd_CFOPComodatoInterestadual").Value = Convert.DBNull
            ' From here to the end of the block, the fields exist only in the update, and each is
            ' sent as NULL when it is Nothing. Since the insert leaves them out, through this
            ' class a record receives these values only once it has been updated.
            If Not .CdCFOPOutrasSaidasNaoEspecificadasEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPOutrasSaidasNaoEspecificadasEstadual").Value = .CdCFOPOutrasSaidasNaoEspecificadasEstadual Else Cmd.Parameters("@Cd_CFOPOutrasSaidasNaoEspecificadasEstadual").Value = Convert.DBNull
            If Not .CdCFOPOutrasSaidasNaoEspecificadasInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual").Value = .CdCFOPOutrasSaidasNaoEspecificadasInterestadual Else Cmd.Parameters("@Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual").Value = Convert.DBNull
            If Not .CdCFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual").Value = .CdCFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual Else Cmd.Parameters("@Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual").Value = Convert.DBNull
            If Not .CdCFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual").Value = .CdCFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual Else Cmd.Parameters("@Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual").Value = Convert.DBNull
            If Not .CdCFOPComplementoDeIcmsStAspectoQuantitativoEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual").Value = .CdCFOPComplementoDeIcmsStAspectoQuantitativoEstadual Else Cmd.Parameters("@Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual").Value = Convert.DBNull
            If Not .CdCFOPComplementoDeIcmsStAspectoQuantitativoInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual").Value = .CdCFOPComplementoDeIcmsStAspectoQuantitativoInterestadual Else Cmd.Parameters("@Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual").Value = Convert.DBNull
            If Not .CdCFOPRetornoDeMercadoriaEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPRetornoDeMercadoriaEstadual").Value = .CdCFOPRetornoDeMercadoriaEstadual Else Cmd.Parameters("@Cd_CFOPRetornoDeMercadoriaEstadual").Value = Convert.DBNull
            If Not .CdCFOPRetornoDeMercadoriaInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPRetornoDeMercadoriaInterestadual").Value = .CdCFOPRetornoDeMercadoriaInterestadual Else Cmd.Parameters("@Cd_CFOPRetornoDeMercadoriaInterestadual").Value = Convert.DBNull
            If Not .CdCFOPSubstituicaoEmGarantiaEstadual Is Nothing Then Cmd.Parameters("@Cd_CFOPSubstituicaoEmGarantiaEstadual").Value = .CdCFOPSubstituicaoEmGarantiaEstadual Else Cmd.Parameters("@Cd_CFOPSubstituicaoEmGarantiaEstadual").Value = Convert.DBNull
            If Not .CdCFOPSubstituicaoEmGarantiaInterestadual Is Nothing Then Cmd.Parameters("@Cd_CFOPSubstituicaoEmGarantiaInterestadual").Value = .CdCFOPSubstituicaoEmGarantiaInterestadual Else Cmd.Parameters("@Cd_CFOPSubstituicaoEmGarantiaInterestadual").Value = Convert.DBNull
        End With

        Try
            ' The affected-row count is discarded, so an update whose key matches no row returns
            ' normally, and the caller cannot tell it from a real change.
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the nature with the given code.
    ''' </summary>
    Private Sub INaturezaProdutoDAL_Excluir(ByRef BDados As BancoDeDados, ByRef CdNatureza As Integer) Implements INaturezaProdutoDAL._excluir
        Dim Cmd As DbCommand
        Cmd = Me._consultarComandoExcluir(BDados.Conexao, CdNatureza)

        ' The key value is set here, after the command is built.
        Cmd.Parameters("@Cd_Natureza").Value = CdNatureza

        Try
            ' Here the key is sent exactly as given, 0 included: CdNatureza 0 goes out as the
            ' number 0, whereas the insert, the update and both per-record checksum methods would
            ' send NULL for it. The affected-row count is not read, so deleting a code that does
            ' not exist completes without error.
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Function INaturezaProdutoDAL_Existe(ByRef BDados As BancoDeDados, ByRef CdNatureza As Integer) As Boolean Implements INaturezaProdutoDAL._existe
        Dim Sql As String
        Dim Cmd As SqlCommand
        ' Declared String so the scalar, whatever its column type, is turned into text before the
        ' emptiness test below.
        Dim Retorno As String

        ' Example: code 0 gives the text from _existeSQLSelect(0) and a command with no
        ' parameters, and whatever that text returns decides the result on its own.
        Sql = NaturezaProdutoDALSQL._existeSQLSelect(CdNatureza)
        Cmd = New SqlCommand(Sql, BDados.Conexao)

        ' The Integer is tested as a Boolean, which is the same as <> 0. Code -3 adds the
        ' parameter, and code 0 adds none.
        If CdNatureza Then
            With Cmd
                .Parameters.Add("@CdNatureza", SqlDbType.Int)
                .Parameters("@CdNatureza").Value = CdNatureza
            End With
        End If

        Try
            ' The scalar is converted to String. When the query returns no row the result is
            ' Nothing, and in Visual Basic Nothing compares equal to String.Empty, so a missing
            ' row gives False.
            Retorno = Cmd.ExecuteScalar

            ' Any first value that converts to an empty string also counts as absent. A row whose
            ' first column holds "" returns False, just like a missing row.
            If Not Retorno = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the single value from _consultarSQLSelectIdentificador, converted to Integer.
    ''' </summary>
    Private Function INaturezaProdutoDAL_ConsultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements INaturezaProdutoDAL._consultarIdentificador
        Dim Sql As String
        Dim Cmd As SqlCommand
        ' Declared Integer, so the scalar is converted on assignment. A result of 15 is returned
        ' as 15.
        Dim Retorno As Integer

        Sql = NaturezaProdutoDALSQL._consultarSQLSelectIdentificador
        ' No parameters are attached, so the result depends only on the table contents and the SQL
        ' text, not on any argument. The text must contain no placeholders.
        Cmd = New SqlCommand(Sql, BDados.Conexao)

        Try
            ' When the query returns no row, the scalar is Nothing and becomes 0 here.
            Retorno = Cmd.ExecuteScalar

            Return Retorno

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum of one nature and returns it as an Integer. CdNatureza is passed
    ''' ByRef but only read.
    ''' </summary>
    Private Function INaturezaProdutoDAL__obterCheckSum(ByRef BDados As BancoDeDados, ByRef CdNatureza As Integer) As Integer Implements INaturezaProdutoDAL._obterNoCheckSum
        Dim Sql As String
        Dim Cmd As SqlCommand

        ' The code is given both to the SQL builder and to the parameter test below, so the two
        ' use the same zero rule: 0 means there is no @CdNatureza parameter.
        Sql = NaturezaProdutoDALSQL._obterNoCheckSumSQLSelect(CdNatureza)
        Cmd = New SqlCommand(Sql, BDados.Conexao)

        If CdNatureza <> 0 Then
            With Cmd
                .Parameters.Add("@CdNatureza", SqlDbType.Int)
                .Parameters("@CdNatureza").Value = CdNatureza
            End With
        End If

        Try
            ' A NULL checksum is returned as 0. When there is no row, the scalar is Nothing and
            ' the Integer return also gives 0. So 0 is returned for both a NULL checksum and a
            ' missing record.
            If IsDBNull(Cmd.ExecuteScalar) Then
                Return 0
            Else
                ' This runs the query a second time on the same connection. The value returned
                ' comes from this run, not from the one tested above, and it is converted to
                ' Integer on return.
                Return Cmd.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Recomputes and stores the checksum of one record on the database side. Run it after the
    ''' record's data has been written, so the checksum covers the final values.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NaturezaProdutoBO As NaturezaProdutoBO) Implements INaturezaProdutoDAL._atualizarCheckSumDeRegistroPAF
        Dim UpDateCheckSum As DbCommand
        ' The builder declares @Cd_Natureza without a value. The block below must assign it before
        ' execution, or the statement fails for a parameter that was not supplied.
        UpDateCheckSum = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With NaturezaProdutoBO
            ' A code of 0 is sent as NULL instead of being passed on as 0.
            If .CdNatureza <> 0 Then
                UpDateCheckSum.Parameters("@Cd_Natureza").Value = .CdNatureza
            Else
                UpDateCheckSum.Parameters("@Cd_Natureza").Value = Convert.DBNull
            End If
        End With

        Try
            ' The affected-row count is not checked, so a code that matches no record finishes
            ' without error.
            UpDateCheckSum.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(UpDateCheckSum, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the checksum of the whole table. The command takes no parameters, so its SQL must
    ''' not contain any placeholders.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements INaturezaProdutoDAL._atualizarCheckSumDeTabelaPAF
        Dim UpDateCheckSum As DbCommand
        ' The command is built afresh from _selectUpDateCheckSumDeTabelaPAFSQL on each call. There
        ' is nothing to fill, so it runs straight away.
        UpDateCheckSum = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            UpDateCheckSum.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(UpDateCheckSum, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Checks the table-level checksum. The outcome rests entirely on the single number the
    ''' validation query returns.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements INaturezaProdutoDAL._validarCheckSumDeTabelaPAF
        Dim Sql As String
        Dim Cmd As SqlCommand
        ' Kept as Object so the comparison below is late-bound and compares by numeric value. A
        ' result of 0 gives True whether the query returns it as an int or a bigint, and 3 gives
        ' False.
        Dim Retorno As Object
        Dim _Retorno As Boolean = False

        Sql = NaturezaProdutoDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        ' No parameters are added, so the validation text has to work without any input from this
        ' method.
        Cmd = New SqlCommand(Sql, BDados.Conexao)

        Try
            ' ExecuteScalar keeps only the first column of the first row. Any further rows or
            ' columns the validation query produces are ignored.
            Retorno = Cmd.ExecuteScalar

            ' A result of exactly 0 means the table is valid. Any other number leaves the default
            ' of False.
            If Retorno = 0 Then
                _Retorno = True
            End If

            Return _Retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Checks the checksum of one record. As with the table check, only a result of 0 counts as
    ''' valid.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NaturezaProdutoBO As NaturezaProdutoBO) As Boolean Implements INaturezaProdutoDAL._validarCheckSumDeRegistroPAF
        Dim Sql As String
        Dim Cmd As SqlCommand
        ' Object, as in the table check, so the 0 comparison below is late-bound and does not
        ' depend on the integer type the SQL returns.
        Dim Retorno As Object
        Dim _Retorno As Boolean

        ' Fixed text without a code argument, unlike the select builders, because the @Cd_Natureza
        ' parameter below is always declared.
        Sql = NaturezaProdutoDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Cmd = New SqlCommand(Sql, BDados.Conexao)
        ' This command is built inline rather than through a builder method, so its placeholder
        ' name has to be kept in step with _selectValidarCheckSumDeRegistroPAFSQL by hand.
        Cmd.Parameters.Add("@Cd_Natureza", SqlDbType.Int, 10, "Cd_Natureza")

        With NaturezaProdutoBO
            ' A code of 0 is sent as NULL.
            If .CdNatureza <> 0 Then
                Cmd.Parameters("@Cd_Natureza").Value = .CdNatureza
            Else
                Cmd.Parameters("@Cd_Natureza").Value = Convert.DBNull
            End If
        End With

        Try
            ' Validity is decided inside the SQL. From the BO only CdNatureza is read, and no
            ' other field is compared here.
            Retorno = Cmd.ExecuteScalar

            ' Without this assignment, _Retorno keeps its default of False, so any non-zero result
            ' reports the record as invalid.
            If Retorno = 0 Then
                _Retorno = True
            End If

            Return _Retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the single value that _obterNoSitTributariaSQL yields for one code, converted to
    ''' String. CdNatureza is taken ByVal here, unlike the other readers, so the caller's variable
    ''' cannot be touched.
    ''' </summary>
    Private Function _ObterNoSitTributaria(ByRef BDados As BancoDeDados, ByVal CdNatureza As Integer) As String Implements INaturezaProdutoDAL._obterNoSitTributaria
        Dim Sql As String
        Dim Cmd As SqlCommand
        Dim Retorno As String

        Sql = NaturezaProdutoDALSQL._obterNoSitTributariaSQL
        Cmd = New SqlCommand(Sql, BDados.Conexao)

        With Cmd
            .Parameters.Add("@CdNatureza", SqlDbType.Int)
            ' Unlike the other select-side methods, this one always adds the parameter, even for a
            ' code of 0, so _obterNoSitTributariaSQL is fixed text that always refers to
            ' @CdNatureza. Example: code 0 is sent as @CdNatureza = 0, rather than being left out
            ' or sent as NULL.
            .Parameters("@CdNatureza").Value = CdNatureza
        End With

        Try
            ' When the query returns no row, the scalar is Nothing and the method returns Nothing.
            Retorno = Cmd.ExecuteScalar
            Return Retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Consultar Comandos"

    ''' <summary>
    ''' Builds the insert command with its parameters declared but no values set. The caller fills
    ''' in the values by name. Each parameter's type must agree with the BO field copied into it:
    ''' the Int parameters take the numeric CFOP fields and the VarChar parameters take the string
    ''' ones.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim Sql As String
        Dim Cmd As SqlCommand
        ' The text from _consultarSQLInsert must refer only to names declared below. A placeholder
        ' with no matching parameter makes execution fail, while a declared parameter that the
        ' text never uses is still sent but has no effect.
        Sql = NaturezaProdutoDALSQL._consultarSQLInsert

        ' conexao is typed DbConnection, while this constructor takes a SqlConnection. The call
        ' therefore relies on a run-time conversion and throws InvalidCastException if a
        ' connection from another provider is passed.
        Cmd = New SqlCommand(Sql, conexao)

        With Cmd
            ' The declaration order follows the field order used when filling the values, which
            ' makes the two lists easy to compare. SqlCommand itself binds by name, not position.
            .Parameters.Add("@Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao", SqlDbType.Int, 10, "Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao")
            ' An input string longer than the declared size is cut to that size before sending.
            ' With size 4, a value such as "51021" would go out as "5102".
            .Parameters.Add("@Cd_CFOPCompraConsumoEstadual", SqlDbType.VarChar, 4, "Cd_CFOPCompraConsumoEstadual")
            .Parameters.Add("@Cd_CFOPCompraConsumoInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPCompraConsumoInterestadual")
            ' For Int, the size argument of 10 does nothing, since the type has a fixed width. The
            ' fourth argument, the source column, is read only by a data adapter when it maps
            ' DataTable columns, and it plays no part when the command is run directly as here.
            .Parameters.Add("@Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual", SqlDbType.Int, 10, "Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual")
            .Parameters.Add("@Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual", SqlDbType.Int, 10, "Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual")
            .Parameters.Add("@Cd_CFOPCompraEstadual", SqlDbType.VarChar, 4, "Cd_CFOPCompraEstadual")
            .Parameters.Add("@Cd_CFOPCompraInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPCompraInterestadual")
            .Parameters.Add("@Cd_CFOPCompRemessaConsertoInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPCompRemessaConsertoInterestadual")
            .Parameters.Add("@Cd_CFOPDevolucaoConsignacaoEstadual", SqlDbType.Int, 10, "Cd_CFOPDevolucaoConsignacaoEstadual")
            .Parameters.Add("@Cd_CFOPDevolucaoConsignacaoIntestadual", SqlDbType.Int, 10, "Cd_CFOPDevolucaoConsignacaoIntestadual")
            .Parameters.Add("@Cd_CFOPDevolucaoEstadual", SqlDbType.VarChar, 4, "Cd_CFOPDevolucaoEstadual")
            .Parameters.Add("@Cd_CFOPDevolucaoInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPDevolucaoInterestadual")
            .Parameters.Add("@Cd_CFOPDevolucaoRemessaGarantiaEstadual", SqlDbType.VarChar, 4, "Cd_CFOPDevolucaoRemessaGarantiaEstadual")
            .Parameters.Add("@Cd_CFOPDevolucaoRemessaGarantiaInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPDevolucaoRemessaGarantiaInterestadual")
            .Parameters.Add("@Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual", SqlDbType.VarChar, 4, "Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual")
            .Parameters.Add("@Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual")
            .Parameters.Add("@Cd_CFOPNotaCupomEstadual", SqlDbType.VarChar, 4, "Cd_CFOPNotaCupomEstadual")
            .Parameters.Add("@Cd_CFOPNotaCupomInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPNotaCupomInterestadual")
            .Parameters.Add("@Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual", SqlDbType.Int, 10, "Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual")
            .Parameters.Add("@Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual", SqlDbType.Int, 10, "Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual")
            .Parameters.Add("@Cd_CFOPRemessaConsertoEstadual", SqlDbType.VarChar, 4, "Cd_CFOPRemessaConsertoEstadual")
            .Parameters.Add("@Cd_CFOPRemessaConsertoInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPRemessaConsertoInterestadual")
            .Parameters.Add("@Cd_CFOPRemessaConsignacaoEstadual", SqlDbType.Int, 10, "Cd_CFOPRemessaConsignacaoEstadual")
            .Parameters.Add("@Cd_CFOPRemessaConsignacaoIntestadual", SqlDbType.Int, 10, "Cd_CFOPRemessaConsignacaoIntestadual")
            .Parameters.Add("@Cd_CFOPRemessaDeBemPorComodatoEstadual", SqlDbType.Int, 10, "Cd_CFOPRemessaDeBemPorComodatoEstadual")
            .Parameters.Add("@Cd_CFOPRemessaDeBemPorComodatoInterestadual", SqlDbType.Int, 10, "Cd_CFOPRemessaDeBemPorComodatoInterestadual")
            .Parameters.Add("@Cd_CFOPSimplesRemessaEstadual", SqlDbType.VarChar, 4, "Cd_CFOPSimplesRemessaEstadual")
            .Parameters.Add("@Cd_CFOPSimplesRemessaInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPSimplesRemessaInterestadual")
            .Parameters.Add("@Cd_CFOPTransferenciaEntreFiliaisEstadual", SqlDbType.VarChar, 4, "Cd_CFOPTransferenciaEntreFiliaisEstadual")
            .Parameters.Add("@Cd_CFOPTransferenciaEntreFiliaisInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPTransferenciaEntreFiliaisInterestadual")
            .Parameters.Add("@Cd_CFOPTrocaProdutoEstadual", SqlDbType.VarChar, 4, "Cd_CFOPTrocaProdutoEstadual")
            .Parameters.Add("@Cd_CFOPTrocaProdutoInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPTrocaProdutoInterestadual")
            .Parameters.Add("@Cd_CFOPVendaAntecipadaEstadual", SqlDbType.Int, 10, "Cd_CFOPVendaAntecipadaEstadual")
            .Parameters.Add("@Cd_CFOPVendaAntecipadaInterestadual", SqlDbType.Int, 10, "Cd_CFOPVendaAntecipadaInterestadual")
            .Parameters.Add("@Cd_CFOPVendaEstadual", SqlDbType.VarChar, 4, "Cd_CFOPVendaEstadual")
            .Parameters.Add("@Cd_CFOPVendaInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPVendaInterestadual")
            .Parameters.Add("@Cd_CompCFOPCompraEstadual", SqlDbType.VarChar, 4, "Cd_CompCFOPCompraEstadual")
            .Parameters.Add("@Cd_CompCFOPCompraInterestadual", SqlDbType.VarChar, 4, "Cd_CompCFOPCompraInterestadual")
            .Parameters.Add("@Cd_CompCFOPDevolucaoEstadual", SqlDbType.VarChar, 4, "Cd_CompCFOPDevolucaoEstadual")
            .Parameters.Add("@Cd_CompCFOPDevolucaoInterestadual", SqlDbType.VarChar, 4, "Cd_CompCFOPDevolucaoInterestadual")
            .Parameters.Add("@Cd_CompCFOPNotaCupomEstadual", SqlDbType.VarChar, 4, "Cd_CompCFOPNotaCupomEstadual")
            .Parameters.Add("@Cd_CompCFOPNotaCupomInterestadual", SqlDbType.VarChar, 4, "Cd_CompCFOPNotaCupomInterestadual")
            .Parameters.Add("@Cd_CompCFOPRemessaConsertoEstadual", SqlDbType.VarChar, 4, "Cd_CompCFOPRemessaConsertoEstadual")
            .Parameters.Add("@Cd_CompCFOPSimplesRemessaEstadual", SqlDbType.VarChar, 4, "Cd_CompCFOPSimplesRemessaEstadual")
            .Parameters.Add("@Cd_CompCFOPSimplesRemessaInterestadual", SqlDbType.VarChar, 4, "Cd_CompCFOPSimplesRemessaInterestadual")
            .Parameters.Add("@Cd_CompCFOPVendaEstadual", SqlDbType.VarChar, 4, "Cd_CompCFOPVendaEstadual")
            .Parameters.Add("@Cd_CompCFOPVendaInterestadual", SqlDbType.VarChar, 4, "Cd_CompCFOPVendaInterestadual")
            ' The key is supplied by the caller rather than generated by this command.
            .Parameters.Add("@Cd_Natureza", SqlDbType.Int, 10, "Cd_Natureza")
            ' Size has no effect on a Bit parameter, so the 6 does not limit the value.
            .Parameters.Add("@Ic_DestacarIcmsST", SqlDbType.Bit, 6, "Ic_DestacarIcmsST")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            ' The 30-character limit applies to names written through this command.
            .Parameters.Add("@Nm_Natureza", SqlDbType.VarChar, 30, "Nm_Natureza")
            .Parameters.Add("@No_SitTributaria", SqlDbType.VarChar, 4, "No_SitTributaria")
            .Parameters.Add("@Cd_CFOPComodatoEstadual", SqlDbType.VarChar, 4, "Cd_CFOPComodatoEstadual")
            .Parameters.Add("@Cd_CFOPComodatoInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPComodatoInterestadual")

        End With

        ' Returns the SqlCommand under its DbCommand type. cmd and Cmd are one variable, because
        ' Visual Basic names are not case-sensitive.
        Return cmd
    End Function

    ''' <summary>
    ''' Builds the update command with the same parameter names as the insert command, because
    ''' INaturezaProdutoDAL_Alterar fills all of them. Adding or removing a field means changing
    ''' this list, the insert list, both fill blocks and the SQL text together.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand


        Dim Sql As String
        Dim Cmd As SqlCommand


        ' _consultarSQLUpdate has to refer to the same names declared below, including the ten
        ' that exist only in this builder. A placeholder without a matching declaration makes the
        ' update fail.
        Sql = NaturezaProdutoDALSQL._consultarSQLUpdate

        Cmd = New SqlCommand(Sql, conexao)


        With Cmd


            ' Everything down to @Cd_CFOPComodatoInterestadual repeats the insert declarations
            ' with the same types and sizes, so the same VarChar(4) and VarChar(30) cut-offs apply
            ' to updated values.
            .Parameters.Add("@Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao", SqlDbType.Int, 10, "Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao")
            .Parameters.Add("@Cd_CFOPCompraConsumoEstadual", SqlDbType.VarChar, 4, "Cd_CFOPCompraConsumoEstadual")
            .Parameters.Add("@Cd_CFOPCompraConsumoInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPCompraConsumoInterestadual")
            .Parameters.Add("@Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual", SqlDbType.Int, 10, "Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual")
            .Parameters.Add("@Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual", SqlDbType.Int, 10, "Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual")
            .Parameters.Add("@Cd_CFOPCompraEstadual", SqlDbType.VarChar, 4, "Cd_CFOPCompraEstadual")
            .Parameters.Add("@Cd_CFOPCompraInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPCompraInterestadual")
            .Parameters.Add("@Cd_CFOPCompRemessaConsertoInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPCompRemessaConsertoInterestadual")
            .Parameters.Add("@Cd_CFOPDevolucaoConsignacaoEstadual", SqlDbType.Int, 10, "Cd_CFOPDevolucaoConsignacaoEstadual")
            .Parameters.Add("@Cd_CFOPDevolucaoConsignacaoIntestadual", SqlDbType.Int, 10, "Cd_CFOPDevolucaoConsignacaoIntestadual")
            .Parameters.Add("@Cd_CFOPDevolucaoEstadual", SqlDbType.VarChar, 4, "Cd_CFOPDevolucaoEstadual")
            .Parameters.Add("@Cd_CFOPDevolucaoInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPDevolucaoInterestadual")
            .Parameters.Add("@Cd_CFOPDevolucaoRemessaGarantiaEstadual", SqlDbType.VarChar, 4, "Cd_CFOPDevolucaoRemessaGarantiaEstadual")
            .Parameters.Add("@Cd_CFOPDevolucaoRemessaGarantiaInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPDevolucaoRemessaGarantiaInterestadual")
            .Parameters.Add("@Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual", SqlDbType.VarChar, 4, "Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual")
            .Parameters.Add("@Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual")
            .Parameters.Add("@Cd_CFOPNotaCupomEstadual", SqlDbType.VarChar, 4, "Cd_CFOPNotaCupomEstadual")
            .Parameters.Add("@Cd_CFOPNotaCupomInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPNotaCupomInterestadual")
            .Parameters.Add("@Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual", SqlDbType.Int, 10, "Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual")
            .Parameters.Add("@Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual", SqlDbType.Int, 10, "Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual")
            .Parameters.Add("@Cd_CFOPRemessaConsertoEstadual", SqlDbType.VarChar, 4, "Cd_CFOPRemessaConsertoEstadual")
            .Parameters.Add("@Cd_CFOPRemessaConsertoInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPRemessaConsertoInterestadual")
            .Parameters.Add("@Cd_CFOPRemessaConsignacaoEstadual", SqlDbType.Int, 10, "Cd_CFOPRemessaConsignacaoEstadual")
            .Parameters.Add("@Cd_CFOPRemessaConsignacaoIntestadual", SqlDbType.Int, 10, "Cd_CFOPRemessaConsignacaoIntestadual")
            .Parameters.Add("@Cd_CFOPRemessaDeBemPorComodatoEstadual", SqlDbType.Int, 10, "Cd_CFOPRemessaDeBemPorComodatoEstadual")
            .Parameters.Add("@Cd_CFOPRemessaDeBemPorComodatoInterestadual", SqlDbType.Int, 10, "Cd_CFOPRemessaDeBemPorComodatoInterestadual")
            .Parameters.Add("@Cd_CFOPSimplesRemessaEstadual", SqlDbType.VarChar, 4, "Cd_CFOPSimplesRemessaEstadual")
            .Parameters.Add("@Cd_CFOPSimplesRemessaInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPSimplesRemessaInterestadual")
            .Parameters.Add("@Cd_CFOPTransferenciaEntreFiliaisEstadual", SqlDbType.VarChar, 4, "Cd_CFOPTransferenciaEntreFiliaisEstadual")
            .Parameters.Add("@Cd_CFOPTransferenciaEntreFiliaisInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPTransferenciaEntreFiliaisInterestadual")
            .Parameters.Add("@Cd_CFOPTrocaProdutoEstadual", SqlDbType.VarChar, 4, "Cd_CFOPTrocaProdutoEstadual")
            .Parameters.Add("@Cd_CFOPTrocaProdutoInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPTrocaProdutoInterestadual")
            .Parameters.Add("@Cd_CFOPVendaAntecipadaEstadual", SqlDbType.Int, 10, "Cd_CFOPVendaAntecipadaEstadual")
            .Parameters.Add("@Cd_CFOPVendaAntecipadaInterestadual", SqlDbType.Int, 10, "Cd_CFOPVendaAntecipadaInterestadual")
            .Parameters.Add("@Cd_CFOPVendaEstadual", SqlDbType.VarChar, 4, "Cd_CFOPVendaEstadual")
            .Parameters.Add("@Cd_CFOPVendaInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPVendaInterestadual")
            .Parameters.Add("@Cd_CompCFOPCompraEstadual", SqlDbType.VarChar, 4, "Cd_CompCFOPCompraEstadual")
            .Parameters.Add("@Cd_CompCFOPCompraInterestadual", SqlDbType.VarChar, 4, "Cd_CompCFOPCompraInterestadual")
            .Parameters.Add("@Cd_CompCFOPDevolucaoEstadual", SqlDbType.VarChar, 4, "Cd_CompCFOPDevolucaoEstadual")
            .Parameters.Add("@Cd_CompCFOPDevolucaoInterestadual", SqlDbType.VarChar, 4, "Cd_CompCFOPDevolucaoInterestadual")
            .Parameters.Add("@Cd_CompCFOPNotaCupomEstadual", SqlDbType.VarChar, 4, "Cd_CompCFOPNotaCupomEstadual")
            .Parameters.Add("@Cd_CompCFOPNotaCupomInterestadual", SqlDbType.VarChar, 4, "Cd_CompCFOPNotaCupomInterestadual")
            .Parameters.Add("@Cd_CompCFOPRemessaConsertoEstadual", SqlDbType.VarChar, 4, "Cd_CompCFOPRemessaConsertoEstadual")
            .Parameters.Add("@Cd_CompCFOPSimplesRemessaEstadual", SqlDbType.VarChar, 4, "Cd_CompCFOPSimplesRemessaEstadual")
            .Parameters.Add("@Cd_CompCFOPSimplesRemessaInterestadual", SqlDbType.VarChar, 4, "Cd_CompCFOPSimplesRemessaInterestadual")
            .Parameters.Add("@Cd_CompCFOPVendaEstadual", SqlDbType.VarChar, 4, "Cd_CompCFOPVendaEstadual")
            .Parameters.Add("@Cd_CompCFOPVendaInterestadual", SqlDbType.VarChar, 4, "Cd_CompCFOPVendaInterestadual")
            ' Declared like every other parameter here. Whether the SQL uses it in a WHERE or a
            ' SET clause is decided by _consultarSQLUpdate.
            .Parameters.Add("@Cd_Natureza", SqlDbType.Int, 10, "Cd_Natureza")
            .Parameters.Add("@Ic_DestacarIcmsST", SqlDbType.Bit, 6, "Ic_DestacarIcmsST")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Natureza", SqlDbType.VarChar, 30, "Nm_Natureza")
            .Parameters.Add("@No_SitTributaria", SqlDbType.VarChar, 4, "No_SitTributaria")
            .Parameters.Add("@Cd_CFOPComodatoEstadual", SqlDbType.VarChar, 4, "Cd_CFOPComodatoEstadual")
            .Parameters.Add("@Cd_CFOPComodatoInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPComodatoInterestadual")
            ' The ten declarations from here on exist only in the update builder. They pair with
            ' the fields at the end of the fill block in INaturezaProdutoDAL_Alterar.
            .Parameters.Add("@Cd_CFOPOutrasSaidasNaoEspecificadasEstadual", SqlDbType.VarChar, 4, "Cd_CFOPOutrasSaidasNaoEspecificadasEstadual")
            .Parameters.Add("@Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual")
            .Parameters.Add("@Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual", SqlDbType.VarChar, 4, "Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual")
            .Parameters.Add("@Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual")
            .Parameters.Add("@Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual", SqlDbType.VarChar, 4, "Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual")
            .Parameters.Add("@Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual")
            .Parameters.Add("@Cd_CFOPRetornoDeMercadoriaEstadual", SqlDbType.VarChar, 4, "Cd_CFOPRetornoDeMercadoriaEstadual")
            .Parameters.Add("@Cd_CFOPRetornoDeMercadoriaInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPRetornoDeMercadoriaInterestadual")
            .Parameters.Add("@Cd_CFOPSubstituicaoEmGarantiaEstadual", SqlDbType.VarChar, 4, "Cd_CFOPSubstituicaoEmGarantiaEstadual")
            .Parameters.Add("@Cd_CFOPSubstituicaoEmGarantiaInterestadual", SqlDbType.VarChar, 4, "Cd_CFOPSubstituicaoEmGarantiaInterestadual")

        End With

        Return Cmd

    End Function

    ''' <summary>
    ''' Builds the delete command with only the key parameter. The caller sets its value.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdNatureza As Integer) As DbCommand

        Dim Sql As String
        Dim Cmd As SqlCommand

        Sql = NaturezaProdutoDALSQL._consultarSQLDelete

        Cmd = New SqlCommand(Sql, conexao)

        With cmd
            ' Only the key is declared, so the delete text may refer to @Cd_Natureza and nothing
            ' else. Declared as Int, the value travels as a number, so 0 stays 0.
            .Parameters.Add("@Cd_Natureza", SqlDbType.Int, 10, "Cd_Natureza")

        End With
        Return cmd
    End Function

    ''' <summary>
    ''' Builds the per-record checksum update with only the key parameter. Its value is set by
    ''' _atualizarCheckSumDeRegistroPAF.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim Sql As String
        Dim UpDateCheckSum As SqlCommand

        ' The SQL text comes from a member whose name starts with _select, but
        ' _atualizarCheckSumDeRegistroPAF runs it with ExecuteNonQuery. What the statement does is
        ' set by that text.
        Sql = NaturezaProdutoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL

        UpDateCheckSum = New SqlCommand(Sql, conexao)

        With UpDateCheckSum
            ' This parameter has the same name and type as the key of the insert and update
            ' commands. The per-record checksum text therefore uses @Cd_Natureza, not the
            ' @CdNatureza of the select-side queries.
            .Parameters.Add("@Cd_Natureza", SqlDbType.Int, 10, "Cd_Natureza")
        End With

        Return UpDateCheckSum
    End Function

    ''' <summary>
    ''' Builds the whole-table checksum update. It takes no parameters, so nothing needs filling
    ''' before it runs.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        Dim sql As String
        Dim UpDateCheckSum As DbCommand

        sql = NaturezaProdutoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL

        ' Unlike the other builders, the variable is typed DbCommand from the start. The object is
        ' still a SqlCommand, and its parameter collection is left empty.
        UpDateCheckSum = New SqlCommand(sql, conexao)

        Return UpDateCheckSum
    End Function
#End Region
End Class
