' Builds the SQL Server command texts that read, write, delete and cross-check FolhaDePagamento
' rows, and the batches that keep linked ItemDespesa, Despesa, Recebimento, ContaAReceber, Caixa,
' ContaAPagar and Vale rows in step with payroll events. Every function is Shared, keeps no state
' and only returns text. The values travel separately as named @ parameters, which the caller must
' bind under the exact names each text uses. Several batches take a number from SequenciadorGeral
' by reading the current value and incrementing it later in the same text, so the statements
' inside a batch must keep their order. Temporary # tables are dropped if present both before and
' after use, so each batch can run again on the same connection.
Imports System.Text

Friend Class FolhaDePagamentoDALSQL

#Region "Comando Select"
    ''' <summary>
    ''' Método acessório do ConsultarIdentificador que gera a toda string SELECT com os possíveis identificadores resultantes de uma pesquisa. 
    ''' </summary>
    ''' <returns>String com o text do comando SELECT</returns>
    ''' <remarks>Possui a integração do objeto local do banco de dados</remarks>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        ' Returns the next FolhaDePagamento code and consumes it in one batch. The SELECT reads
        ' the counter first and the UPDATE then adds one, so the value handed back is the one just
        ' reserved. Swapping the two statements would return a code one ahead and leave a gap. The
        ' result set comes from the SELECT, while the UPDATE only reports a row count.
        Dim sql As New StringBuilder
        ' The code is the text of No_Sequencial followed by the text of Parametro.No_BD, converted
        ' back to an integer: counter 57 with No_BD 3 gives "57" + "3" = "573", returned as 573. A
        ' concatenation longer than the integer range makes the conversion raise an error. With no
        ' join condition between the two tables, one row is returned per Parametro row.
        sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        sql.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        ' Only the counter row named Cd_FolhaDePagamento is read. The WHERE of the UPDATE below
        ' must name the same attribute, or the code read and the code advanced would belong to
        ' different counters.
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_FolhaDePagamento'")
        sql.AppendLine("UPDATE SequenciadorGeral ")
        sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_FolhaDePagamento'")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Método acessório do ConsultarFiltrados que gera a toda string SELECT com as restrições das colunas que não são null, minimizando as restrições
    ''' </summary>
    ''' <param name="CdFolhaDePagamento">Armazena o valor da coluna</param>
    ''' <param name="CdPessoaUsuaria">Armazena o valor da coluna</param>
    ''' <param name="NoMesReferenciaInicial">Armazena o valor da coluna</param>
    ''' <param name="NoMesReferenciaFinal">Armazena o valor da coluna</param>
    ''' <param name="NoAnoReferenciaInicial">Armazena o valor da coluna</param>
    ''' <param name="NoAnoReferenciaFinal">Armazena o valor da coluna</param>
    ''' <param name="NoDespesa">Armazena o valor da coluna</param>
    ''' <returns>String com o text do comando SELECT</returns>
    ''' <remarks>Possui a integração do objeto local do banco de dados</remarks>
    Friend Shared Function _consultarSQLSelect(Optional CdFolhaDePagamento As Integer = 0,
                                               Optional CdPessoaUsuaria As Integer = 0,
                                               Optional NoAnoReferenciaInicial As Integer = 0,
                                               Optional NoAnoReferenciaFinal As Integer = 0,
                                               Optional NoDespesa As Integer = 0,
                                               Optional NoMesReferenciaInicial As Integer = 0,
                                               Optional NoMesReferenciaFinal As Integer = 0) As String
        ' Builds a filtered SELECT in which each argument left at 0 is skipped. An Integer
        ' compared with Nothing is compared with 0, so 0 means "no filter" and can never itself be
        ' searched for. With every argument at 0 the text has no WHERE and returns the whole
        ' table.
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       FolhaDePagamento.Cd_FolhaDePagamento,")
        sql.AppendLine("       FolhaDePagamento.Cd_PessoaUsuaria,")
        sql.AppendLine("       FolhaDePagamento.Ds_FolhaDePagamento,")
        sql.AppendLine("       FolhaDePagamento.Ic_Concluido,")
        sql.AppendLine("       FolhaDePagamento.Ic_Sincronizado,")
        sql.AppendLine("       FolhaDePagamento.No_AnoReferencia,")
        sql.AppendLine("       FolhaDePagamento.No_Despesa,")
        sql.AppendLine("       FolhaDePagamento.No_MesReferencia,")
        ' BINARY_CHECKSUM(*) is taken over every column of the row and returned as No_CheckSum.
        ' _obterSQLSelect and _obterNoCheckSumSQLSelect use the same expression, so their values
        ' for one row can be compared: a different value means the row changed between the two
        ' reads.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   FolhaDePagamento")
        ' Clausula stays False until the first filter is written. That filter gets the WHERE
        ' keyword and each later one gets And. With only CdPessoaUsuaria 5 and NoDespesa 7, the
        ' text ends "WHERE ... Cd_PessoaUsuaria=@CdPessoaUsuaria And ... No_Despesa=@NoDespesa".
        ' Only the parameters whose filter appears need binding.
        Dim Clausula As Boolean
        If CdFolhaDePagamento <> Nothing Then
            If Clausula = False Then
                sql.AppendLine("WHERE    ") : Clausula = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FolhaDePagamento.Cd_FolhaDePagamento=@CdFolhaDePagamento")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Clausula = False Then
                sql.AppendLine("WHERE    ") : Clausula = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FolhaDePagamento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' The year range is applied only when both ends are nonzero; start 2020 with end 0 writes
        ' no year filter at all. Both ends are inclusive under Between, so 2020 to 2022 keeps
        ' 2020, 2021 and 2022.
        If NoAnoReferenciaInicial <> Nothing And NoAnoReferenciaFinal <> Nothing Then
            If Clausula = False Then
                sql.AppendLine("WHERE    ") : Clausula = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FolhaDePagamento.No_AnoReferencia Between @NoAnoReferenciaInicial AND @NoAnoReferenciaFinal")
        End If
        ' Tested against 0 directly, which for an Integer gives the same result as the Nothing
        ' tests used for the other filters.
        If NoDespesa <> 0 Then
            If Clausula = False Then
                sql.AppendLine("WHERE    ") : Clausula = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FolhaDePagamento.No_Despesa=@NoDespesa")
        End If
        ' The month range follows the year rule: both ends must be nonzero and both are inclusive.
        ' It is a separate condition, not a combined year-month period. Years 2020 to 2021 with
        ' months 11 to 12 keep November and December of each year, not every month from November
        ' 2020 through December 2021.
        If NoMesReferenciaInicial <> Nothing And NoMesReferenciaFinal <> Nothing Then
            If Clausula = False Then
                sql.AppendLine("WHERE    ") : Clausula = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FolhaDePagamento.No_MesReferencia Between @NoMesReferenciaInicial AND @NoMesReferenciaFinal")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Método acessório do Consultar que gera a toda string SELECT com as principais chaves primárias
    ''' </summary>
    ''' <param name="CdFolhaDePagamento">Armazena o valor da chave primária</param>
    ''' <param name="CdPessoaUsuaria">Armazena o valor da chave primária</param>
    ''' <returns>String com o text do comando SELECT</returns>
    ''' <remarks>Possui a integração do objeto local do banco de dados</remarks>
    Friend Shared Function _obterSQLSelect(ByRef CdFolhaDePagamento As Integer, ByRef CdPessoaUsuaria As Integer) As String
        ' Uses the same columns and checksum as _consultarSQLSelect but filters only by the two
        ' key columns. A key passed as 0 drops its condition, so passing only CdPessoaUsuaria
        ' returns every FolhaDePagamento of that user instead of one row. The ByRef arguments are
        ' only read here.
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       FolhaDePagamento.Cd_FolhaDePagamento,")
        sql.AppendLine("       FolhaDePagamento.Cd_PessoaUsuaria,")
        sql.AppendLine("       FolhaDePagamento.Ds_FolhaDePagamento,")
        sql.AppendLine("       FolhaDePagamento.Ic_Concluido,")
        sql.AppendLine("       FolhaDePagamento.Ic_Sincronizado,")
        sql.AppendLine("       FolhaDePagamento.No_AnoReferencia,")
        sql.AppendLine("       FolhaDePagamento.No_Despesa,")
        sql.AppendLine("       FolhaDePagamento.No_MesReferencia,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   FolhaDePagamento")

        ' Same WHERE/And switch as in _consultarSQLSelect: the first nonzero key opens the WHERE,
        ' and the second is joined with And.
        Dim Clausula As Boolean
        If CdFolhaDePagamento <> Nothing Then
            If Clausula = False Then
                sql.AppendLine("WHERE    ") : Clausula = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FolhaDePagamento.Cd_FolhaDePagamento=@CdFolhaDePagamento")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Clausula = False Then
                sql.AppendLine("WHERE    ") : Clausula = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FolhaDePagamento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Método acessório do Existe que gera a toda string SELECT apenas com o resultado da existencia do objeto com base nas principais chaves primárias
    ''' </summary>
    ''' <param name="CdFolhaDePagamento">Armazena o valor da chave primária</param>
    ''' <param name="CdPessoaUsuaria">Armazena o valor da chave primária</param>
    ''' <returns>String com o text do comando SELECT</returns>
    ''' <remarks>Possui a integração do objeto local do banco de dados</remarks>
    Friend Shared Function _existeSQLSelect(ByRef CdFolhaDePagamento As Integer, ByRef CdPessoaUsuaria As Integer) As String
        ' Lists the row's columns without a checksum. Cd_PessoaUsuaria comes before
        ' Cd_FolhaDePagamento here, the reverse of the other selects, so code that reads columns
        ' by position cannot share an index map with them. Existence is shown by whether any row
        ' comes back. With both keys at 0 the text has no WHERE, so any row in the table counts.
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       FolhaDePagamento.Cd_PessoaUsuaria,")
        sql.AppendLine("       FolhaDePagamento.Cd_FolhaDePagamento,")
        sql.AppendLine("       FolhaDePagamento.Ds_FolhaDePagamento,")
        sql.AppendLine("       FolhaDePagamento.Ic_Concluido,")
        sql.AppendLine("       FolhaDePagamento.Ic_Sincronizado,")
        sql.AppendLine("       FolhaDePagamento.No_AnoReferencia,")
        sql.AppendLine("       FolhaDePagamento.No_Despesa,")
        sql.AppendLine("       FolhaDePagamento.No_MesReferencia")
        sql.AppendLine("FROM   FolhaDePagamento")

        Dim Clausula As Boolean
        If CdFolhaDePagamento <> Nothing Then
            If Clausula = False Then
                sql.AppendLine("WHERE    ") : Clausula = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FolhaDePagamento.Cd_FolhaDePagamento=@CdFolhaDePagamento")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Clausula = False Then
                sql.AppendLine("WHERE    ") : Clausula = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FolhaDePagamento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Método acessório do ObterNoCheckSum que gera a toda string SELECT apenas com o numero de checksum atual do objeto 
    ''' </summary>
    ''' <param name="CdFolhaDePagamento">Armazena o valor da chave primária</param>
    ''' <param name="CdPessoaUsuaria">Armazena o valor da chave primária</param>
    ''' <returns>String com o text do comando SELECT</returns>
    ''' <remarks>Possui a integração do objeto local do banco de dados</remarks>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdFolhaDePagamento As Integer, ByRef CdPessoaUsuaria As Integer) As String
        ' Returns only the checksum, computed with the same BINARY_CHECKSUM(*) as the full
        ' selects, so it can be compared with a No_CheckSum read earlier without loading the
        ' columns again. With both keys at 0 it yields one checksum per row of the table.
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   FolhaDePagamento")

        Dim Clausula As Boolean
        If CdFolhaDePagamento <> Nothing Then
            If Clausula = False Then
                sql.AppendLine("WHERE    ") : Clausula = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FolhaDePagamento.Cd_FolhaDePagamento=@CdFolhaDePagamento")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Clausula = False Then
                sql.AppendLine("WHERE    ") : Clausula = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FolhaDePagamento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return sql.ToString
    End Function
#End Region
#Region "Comando Insert"
    ''' <summary>
    ''' Método acessório da InserirNaTransacao que gera a toda string INSERT com os respectivos Parâmeters
    ''' </summary>
    ''' <returns>String com o text do comando INSERT</returns>
    ''' <remarks>Possui a integração do objeto local do banco de dados</remarks>
    Friend Shared Function _consultarSQLInsert() As String
        ' The key Cd_FolhaDePagamento is inserted from a parameter, so it must be bound with a
        ' code obtained beforehand, for example from _consultarSQLSelectIdentificador.
        ' Placeholders here use underscores (@Cd_FolhaDePagamento), unlike the select filters.
        Dim sql As New StringBuilder
        sql.AppendLine("INSERT INTO FolhaDePagamento")
        sql.AppendLine("           (Cd_FolhaDePagamento")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Ds_FolhaDePagamento")
        sql.AppendLine("           ,Ic_Concluido")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_AnoReferencia")
        sql.AppendLine("           ,No_Despesa")
        sql.AppendLine("           ,No_MesReferencia)")
        sql.AppendLine("VALUES")
        ' Each value placeholder sits in the same position as its column in the list above. Adding
        ' a column means adding it to both lists at the same place.
        sql.AppendLine("           (@Cd_FolhaDePagamento")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Ds_FolhaDePagamento")
        sql.AppendLine("           ,@Ic_Concluido")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_AnoReferencia")
        sql.AppendLine("           ,@No_Despesa")
        sql.AppendLine("           ,@No_MesReferencia)")

        Return sql.ToString
    End Function
#End Region
#Region "Comando Update"
    ''' <summary>
    ''' Método acessório da AlterarNaTransacao que gera a toda string UPDATE com a principal Chave Primária no Where
    ''' </summary>
    ''' <returns>String com o text do comando UPDATE com restrição pelas chaves primarias nele contido</returns>
    ''' <remarks>Possui a integração do objeto local do banco de dados</remarks>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Only the non-key columns are set. Cd_FolhaDePagamento and Cd_PessoaUsuaria appear only
        ' in the WHERE, so a row's keys cannot change through this text. If no row matches both
        ' keys, the statement affects zero rows and raises no error, so a caller that must know
        ' has to check the affected-row count.
        Dim sql As New StringBuilder
        sql.AppendLine("Update FolhaDePagamento")
        sql.AppendLine("SET    Ds_FolhaDePagamento = @Ds_FolhaDePagamento")
        sql.AppendLine("      ,Ic_Concluido = @Ic_Concluido")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,No_AnoReferencia = @No_AnoReferencia")
        sql.AppendLine("      ,No_Despesa = @No_Despesa")
        sql.AppendLine("      ,No_MesReferencia = @No_MesReferencia")
        ' Both keys are required. Unlike the select builders, this text has no optional
        ' conditions, so a key bound as 0 simply matches no row.
        sql.AppendLine("WHERE  Cd_FolhaDePagamento = @Cd_FolhaDePagamento")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString
    End Function

#End Region
#Region "Comando Delete"
    ''' <summary>
    ''' Método acessório da ExcluirNaTransacao que gera a toda string DELETE com a principal Chave Primária no Where
    ''' </summary>
    ''' <returns>String com o text do comando DELETE com restrição pelas chaves primarias nele contido</returns>
    ''' <remarks>Possui a integração do objeto local do banco de dados</remarks>
    Friend Shared Function _consultarSQLDelete() As String
        ' Deletes at most the row matching both keys; zero affected rows means nothing matched.
        ' The text deletes only from FolhaDePagamento, and the linked payroll rows handled by the
        ' other batches in this class are not touched.
        Dim sql As New StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   FolhaDePagamento")
        sql.AppendLine("WHERE  Cd_FolhaDePagamento = @Cd_FolhaDePagamento")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString
    End Function
#End Region
#Region "Comando Over"
    ''' <summary>
    ''' Método acessório da AtualizarStatusFolhaDePagamento que gera a toda string UPDATE podendo ser consultada pelo método ValidarChecksum 
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Armazena o número da pessoa usuaria logada, necessário para criar o WHERE na String</param>
    ''' <param name="CdFolhaDePagamento">Armazena o número da folha de pagamento, necessário para criar o WHERE na String</param>
    ''' <param name="IcStatus">Armazena o status de conclusão da folha de pagamento</param>
    ''' <returns>String com o text do comando UPDATE</returns>
    ''' <remarks>Possui a integração do objeto local do banco de dados</remarks>
    Friend Shared Function _atualizarStatusFolhaDePagamentoSql(CdPessoaUsuaria As Integer,
                                                               CdFolhaDePagamento As Integer,
                                                               IcStatus As Boolean) As String
        ' Changes only Ic_Concluido; every other column, including Ic_Sincronizado, is left as it
        ' is. The placeholders are @IcStatus, @CdPessoaUsuaria and @CdFolhaDePagamento.
        Dim sql As New StringBuilder
        sql.AppendLine("UpDate FolhaDePagamento")
        sql.AppendLine("Set    Ic_Concluido = @IcStatus")
        sql.AppendLine("Where  Cd_PessoaUsuaria =@CdPessoaUsuaria")
        sql.AppendLine("       And  Cd_FolhaDePagamento =@CdFolhaDePagamento")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Método acessório da AtualizarCheckSumDeRegistro que gera a toda string UPDATE podendo ser consultada pelo método ValidarChecksum 
    ''' </summary>
    ''' <returns>String com o text do comando UPDATE</returns>
    ''' <remarks>Possui a integração do objeto local do banco de dados</remarks>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        ' Stores in No_CheckSumPAF a BINARY_CHECKSUM expression built from a literal and the
        ' non-key columns of the row named by both keys. _selectValidarCheckSumDeRegistroPAFSQL
        ' subtracts the same expression from the stored value. The column list and the literal
        ' must therefore stay identical in both texts, or every comparison would show a
        ' difference.
        Dim sql As New StringBuilder
        sql.AppendLine("Update FolhaDePagamento")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ds_FolhaDePagamento")
        sql.AppendLine("      ,Ic_Concluido")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,No_AnoReferencia")
        sql.AppendLine("      ,No_Despesa")
        sql.AppendLine("      ,No_MesReferencia")
        sql.AppendLine("WHERE  Cd_FolhaDePagamento = @Cd_FolhaDePagamento")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Método acessório da AtualizarCheckSumDeTabela que gera a toda string UPDATE podendo ser consultada pelo método ValidarChecksum 
    ''' </summary>
    ''' <returns>String com o text do comando UPDATE</returns>
    ''' <remarks>Possui a integração do objeto local do banco de dados</remarks>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        ' Records the current row count of FolhaDePagamento in the CheckSumTabela row named
        ' 'FolhaDePagamento'; with 12 rows, the stored No_CheckSum becomes 12. If that
        ' CheckSumTabela row does not exist, the update changes nothing and does not create it.
        Dim sql As New StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM FolhaDePagamento)")
        sql.AppendLine("WHERE  Nm_Tabela = 'FolhaDePagamento'")
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Método acessório da ValidarCheckSumDeTabela que gera a toda string SELECT podendo ser consultada pelo método ValidarChecksum 
    ''' </summary>
    ''' <returns>String com o text do comando SELECT</returns>
    ''' <remarks>Possui a integração do objeto local do banco de dados</remarks>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        ' Returns the table's current row count minus the count stored by
        ' _selectUpDateCheckSumDeTabelaPAFSQL. With 14 rows against a stored 12,
        ' Qt_DiferencaCheckSum is 2, and 0 means the counts match. Only the number of rows is
        ' compared, so an edited row, or a delete paired with an insert, leaves the difference at
        ' 0. With no CheckSumTabela row the subquery yields NULL, and so does the result.
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'FolhaDePagamento') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   FolhaDePagamento")
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Método acessório da ValidarCheckSumDeRegistro que gera a toda string SELECT podendo ser consultada pelo método ValidarChecksum 
    ''' </summary>
    ''' <returns>String com o text do comando SELECT</returns>
    ''' <remarks>Possui a integração do objeto local do banco de dados</remarks>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        ' Returns the stored No_ChecksumPAF minus a fresh checksum of the same columns. A result
        ' of 0 means the columns hash as they did when _selectUpDateCheckSumDeRegistroPAFSQL last
        ' ran for these keys. Any other value means the row changed since then.
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ds_FolhaDePagamento")
        sql.AppendLine("      ,Ic_Concluido")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,No_AnoReferencia")
        sql.AppendLine("      ,No_Despesa")
        sql.AppendLine("      ,No_MesReferencia")
        sql.AppendLine("WHERE  Cd_FolhaDePagamento = @Cd_FolhaDePagamento")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' SQL para criar ItemDespessa da tabela de EventoFolhaDePagamentoFuncionario 
    ''' </summary>
    Friend Shared Function _atualizarRelacionadosAInclusaoOuAlteracaoDeEventoFolhaDePagamentoFuncionarioDespesaSql(CdPessoaUsuaria As Integer,
                                                                                                                   CdFolhaDePagamento As Integer,
                                                                                                                   CdFuncionario As Integer,
                                                                                                                   CdEventoFolhaDePagamento As Integer) As String
        ' Runs as one batch that creates or refreshes the ItemDespesa for a single payroll event
        ' of a single employee, then fixes the Despesa total. Existing # tables are dropped first
        ' because SELECT INTO fails when its target already exists in the session. That would
        ' happen if an earlier run on the same connection stopped before its own cleanup.
        Dim sql As New StringBuilder
        sql.AppendLine("IF OBJECT_ID('tempdb..#TempItemDespesa') IS NOT NULL")
        sql.AppendLine("DROP TABLE #TempItemDespesa")
        sql.AppendLine("")
        sql.AppendLine("IF OBJECT_ID('tempdb..#TempLanCCPessoa') IS NOT NULL")
        sql.AppendLine("DROP TABLE #TempLanCCPessoa")
        sql.AppendLine("")
        ' An event with no No_ItemDespesa yet is marked INCLUSAO and gets a new item. One that
        ' already points to an item is marked ALTERACAO, and its item is overwritten. The
        ' statements below each act only on their own mark, so one run takes either the creation
        ' path or the change path.
        sql.AppendLine("SELECT Case When EventoFolhaDePagamentoFuncionario.No_ItemDespesa IS NULL Then 'INCLUSAO'")
        sql.AppendLine("	             Else 'ALTERACAO'")
        sql.AppendLine("	   End As Ds_Edicao")
        sql.AppendLine("      ,EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        sql.AppendLine("      ,EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento")
        sql.AppendLine("	  ,EventoFolhaDePagamentoFuncionario.Cd_Funcionario")
        sql.AppendLine("	  ,EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento")
        sql.AppendLine("	  ,Despesa.No_Despesa")
        sql.AppendLine("	  ,Despesa.Dt_Lancamento")
        ' The new item number is one past the highest existing number in the same Despesa, meaning
        ' the same user and Cd_SeqDespesa. Items 1, 2 and 5 give 6, and a Despesa with no items
        ' gives IsNull(NULL,0)+1 = 1. For ALTERACAO the number already stored on the event is
        ' kept.
        sql.AppendLine("      ,Case When EventoFolhaDePagamentoFuncionario.No_ItemDespesa IS NULL Then (SELECT IsNull(Max(ItemDespesa.No_ItemDespesa),0) + 1 FROM ItemDespesa WHERE ItemDespesa.Cd_PessoaUsuaria = Despesa.Cd_PessoaUsuaria And ItemDespesa.Cd_SeqDespesa = Despesa.Cd_SeqDespesa) ")
        sql.AppendLine("	             Else No_ItemDespesa")
        sql.AppendLine("	   End As No_ItemDespesa")
        sql.AppendLine("      ,Despesa.Cd_SeqDespesa")
        sql.AppendLine("      ,EventoFolhaDePagamentoFuncionario.Cd_ContaGerencial")
        ' Every new or changed item gets the lowest Cd_CentroDeResultado in the whole
        ' CentroDeResultado table, whatever the event. If that table is empty, the value is NULL.
        sql.AppendLine("	  ,(SELECT Min(Cd_CentroDeResultado) FROM CentroDeResultado) As Cd_CentroDeResultado")
        ' The history text joins the payroll code and the employee's right-trimmed name. Payroll
        ' 15 for a person whose Nm_Pessoa is "X  " gives "FOLHA PG 15, X". The text is rewritten
        ' on every ALTERACAO as well.
        sql.AppendLine("      ,'FOLHA PG ' + Convert(Varchar,EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento) + ', ' + RTrim(Pessoa.Nm_Pessoa) As Nm_HistoricoComplementar")
        sql.AppendLine("      ,EventoFolhaDePagamentoFuncionario.Vl_Evento As Vl_Lancamento")
        sql.AppendLine("INTO   #TempItemDespesa")
        ' All joins are inner. The temp table stays empty, and every later statement does nothing,
        ' when the payroll has no Despesa matching its No_Despesa, the employee has no
        ' FolhaDePagamentoFuncionario row, the event definition is missing, or the employee has no
        ' Pessoa row.
        sql.AppendLine("FROM FolhaDePagamento")
        sql.AppendLine("     INNER JOIN Despesa ON Despesa.Cd_PessoaUsuaria = FolhaDePagamento.Cd_PessoaUsuaria")
        sql.AppendLine("                        And Despesa.No_Despesa = FolhaDePagamento.No_Despesa")
        sql.AppendLine("     INNER JOIN EventoFolhaDePagamentoFuncionario On EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria = FolhaDePagamento.Cd_PessoaUsuaria")
        sql.AppendLine("                                                  And EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento  = FolhaDePagamento.Cd_FolhaDePagamento")
        sql.AppendLine("     INNER JOIN EventoFolhaDePagamento ON EventoFolhaDePagamento.Cd_PessoaUsuaria = EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        sql.AppendLine("                                       And EventoFolhaDePagamento.Cd_EventoFolhaDePagamento = EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento")
        sql.AppendLine("     INNER JOIN FolhaDePagamentoFuncionario ON FolhaDePagamentoFuncionario.Cd_PessoaUsuaria = EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        sql.AppendLine("                                            And FolhaDePagamentoFuncionario.Cd_FolhaDePagamento = EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento")
        sql.AppendLine("                                            And FolhaDePagamentoFuncionario.Cd_Funcionario = EventoFolhaDePagamentoFuncionario.Cd_Funcionario")
        sql.AppendLine("    INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = FolhaDePagamentoFuncionario.Cd_Funcionario")
        sql.AppendLine("WHERE  EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento = @CdFolhaDePagamento")
        sql.AppendLine("       And EventoFolhaDePagamentoFuncionario.Cd_Funcionario = @CdFuncionario")
        sql.AppendLine("       And EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento = @CdEventoFolhaDePagamento")
        ' Only event types 1 and 3 produce expense items; _atualizarFolhaDePagamentoSql labels
        ' these DESPESA and ESTORNO DE DESPESA. Any other type leaves the temp table empty.
        sql.AppendLine("	   And EventoFolhaDePagamento.No_TipoEventoFolhaDePagamento IN (1,3)")
        sql.AppendLine("")
        ' Inserts the INCLUSAO row using the number computed above. Vl_Lancamento comes straight
        ' from the event's Vl_Evento, so a negative event produces a negative line.
        sql.AppendLine("INSERT INTO ItemDespesa (")
        sql.AppendLine("       Cd_PessoaUsuaria,")
        sql.AppendLine("	   No_ItemDespesa,")
        sql.AppendLine("	   Cd_SeqDespesa,")
        sql.AppendLine("	   Cd_ContaGerencial,")
        sql.AppendLine("	   Cd_CentroDeResultado,")
        sql.AppendLine("	   Nm_HistoricoComplementar,")
        sql.AppendLine("	   Vl_Lancamento)")
        sql.AppendLine("SELECT Cd_PessoaUsuaria,")
        sql.AppendLine("	   No_ItemDespesa,")
        sql.AppendLine("	   Cd_SeqDespesa,")
        sql.AppendLine("	   Cd_ContaGerencial,")
        sql.AppendLine("	   Cd_CentroDeResultado,")
        sql.AppendLine("	   Nm_HistoricoComplementar,")
        sql.AppendLine("	   Vl_lancamento")
        sql.AppendLine("FROM   #TempItemDespesa")
        sql.AppendLine("WHERE  #TempItemDespesa.Ds_Edicao = 'INCLUSAO'")
        sql.AppendLine("")
        ' For ALTERACAO, the existing item is found by user, by the item number already stored on
        ' the event and by the Despesa's Cd_SeqDespesa. Its account, result centre, history text
        ' and value are then overwritten from the event.
        sql.AppendLine("UPDATE ItemDespesa")
        sql.AppendLine("SET    Cd_ContaGerencial = #TempItemDespesa.Cd_ContaGerencial")
        sql.AppendLine("	  ,Cd_CentroDeResultado = #TempItemDespesa.Cd_CentroDeResultado")
        sql.AppendLine("	  ,Nm_HistoricoComplementar = #TempItemDespesa.Nm_HistoricoComplementar")
        sql.AppendLine("	  ,Vl_Lancamento =  #TempItemDespesa.Vl_lancamento")
        sql.AppendLine("FROM   #TempItemDespesa")
        sql.AppendLine("       INNER JOIN ItemDespesa ON ItemDespesa.Cd_PessoaUsuaria = #TempItemDespesa.Cd_PessoaUsuaria")
        sql.AppendLine("	              And ItemDespesa.No_ItemDespesa = #TempItemDespesa.No_ItemDespesa")
        sql.AppendLine("				  And ItemDespesa.Cd_SeqDespesa = #TempItemDespesa.Cd_SeqDespesa")
        sql.AppendLine("WHERE  #TempItemDespesa.Ds_Edicao = 'ALTERACAO'")
        sql.AppendLine("")
        ' Writes the new item number and Cd_SeqDespesa back onto the event. This must follow the
        ' INSERT so the link never points to a missing item. It is also what turns the next run
        ' for this event into ALTERACAO instead of inserting a second item.
        sql.AppendLine("UPDATE EventoFolhaDePagamentoFuncionario")
        sql.AppendLine("SET    No_ItemDespesa = #TempItemDespesa.No_ItemDespesa")
        sql.AppendLine("      ,Cd_SeqDespesa = #TempItemDespesa.Cd_SeqDespesa")
        sql.AppendLine("FROM   #TempItemDespesa")
        sql.AppendLine("       INNER JOIN EventoFolhaDePagamentoFuncionario ON EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria = #TempItemDespesa.Cd_PessoaUsuaria")
        sql.AppendLine("	              And EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento = #TempItemDespesa.Cd_FolhaDePagamento")
        sql.AppendLine("				  And EventoFolhaDePagamentoFuncionario.Cd_Funcionario = #TempItemDespesa.Cd_Funcionario")
        sql.AppendLine("				  And EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento = #TempItemDespesa.Cd_EventoFolhaDePagamento")
        sql.AppendLine("WHERE  #TempItemDespesa.Ds_Edicao = 'INCLUSAO'")
        sql.AppendLine("")
        ' Vl_Total is recomputed from all items of the Despesa rather than adjusted by the changed
        ' value, so repeated runs give the same result; items of 100 and 50 leave Vl_Total at 150.
        ' It runs last so it sees the inserted or updated line.
        sql.AppendLine("UPDATE Despesa")
        sql.AppendLine("SET    Vl_Total = (SELECT IsNull(Sum(Vl_Lancamento),0)")
        sql.AppendLine("                   FROM   ItemDespesa ")
        sql.AppendLine("				   WHERE  ItemDespesa.Cd_PessoaUsuaria = Despesa.Cd_PessoaUsuaria ")
        sql.AppendLine("				          And ItemDespesa.Cd_SeqDespesa = Despesa.Cd_SeqDespesa)")
        sql.AppendLine("FROM   #TempItemDespesa")
        sql.AppendLine("       INNER JOIN Despesa ON Despesa.Cd_PessoaUsuaria = #TempItemDespesa.Cd_PessoaUsuaria")
        sql.AppendLine("	              And Despesa.No_Despesa = #TempItemDespesa.No_Despesa")
        ' The temp tables are dropped at the end as well, so they do not stay in the session until
        ' the connection closes.
        sql.AppendLine("IF OBJECT_ID('tempdb..#TempItemDespesa') IS NOT NULL")
        sql.AppendLine("DROP TABLE #TempItemDespesa")
        sql.AppendLine("")
        sql.AppendLine("IF OBJECT_ID('tempdb..#TempLanCCPessoa') IS NOT NULL")
        sql.AppendLine("DROP TABLE #TempLanCCPessoa")
        sql.AppendLine("")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' String SQL para criar Recebimento e gerar a relação com a EventoFolhaDePagamentoFuncionario
    ''' </summary>
    Friend Shared Function _atualizarRelacionadosAInclusaoOuAlteracaoDeEventoFolhaDePagamentoFuncionarioRecebimentoSql(CdPessoaUsuaria As Integer,
                                                                                                                       CdFolhaDePagamento As Integer,
                                                                                                                       CdFuncionario As Integer,
                                                                                                                       CdEventoFolhaDePagamento As Integer) As String
        ' Follows the ItemDespesa batch pattern but for event type 2. It creates or changes a
        ' Recebimento against the event's ContaAReceber, then recomputes that account's paid
        ' total, balance and situation.
        Dim sql As New StringBuilder
        sql.AppendLine("")
        sql.AppendLine("-- Se existir as tabelas temporária, exclui")
        sql.AppendLine("IF OBJECT_ID('tempdb..#RegistroAEditar') IS NOT NULL")
        sql.AppendLine("DROP TABLE #RegistroAEditar")
        sql.AppendLine("")
        ' An event without No_Recebimento is INCLUSAO and gets a new number. One that has a number
        ' is ALTERACAO, and only the existing receipt's amounts are refreshed.
        sql.AppendLine("SELECT Case When EventoFolhaDePagamentoFuncionario.No_Recebimento IS NULL Then 'INCLUSAO'")
        sql.AppendLine("	        Else 'ALTERACAO'")
        sql.AppendLine("	   End As Ds_Edicao,")
        ' The new receipt number is the counter text followed by Parametro.No_BD, kept as text
        ' with no integer conversion; counter 41 with No_BD 2 gives "412". It is read before the
        ' counter is advanced below, so the stored value is the one being consumed.
        sql.AppendLine("	   Case When EventoFolhaDePagamentoFuncionario.No_Recebimento IS NULL Then (SELECT Convert(Varchar,No_Sequencial) + Convert(Varchar,Parametro.No_BD) FROM SequenciadorGeral,Parametro WHERE SequenciadorGeral.Nm_Atributo = 'No_Recebimento')")
        sql.AppendLine("	        Else EventoFolhaDePagamentoFuncionario.No_Recebimento")
        sql.AppendLine("	   End As No_Recebimento,")
        sql.AppendLine("	   EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria,")
        sql.AppendLine("	   EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento,")
        sql.AppendLine("	   EventoFolhaDePagamentoFuncionario.Cd_Funcionario,")
        sql.AppendLine("	   EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento,")
        sql.AppendLine("	   EventoFolhaDePagamentoFuncionario.Cd_ContaAReceber,")
        sql.AppendLine("	   EventoFolhaDePagamentoFuncionario.Vl_Evento")
        sql.AppendLine("INTO   #RegistroAEditar")
        sql.AppendLine("FROM   EventoFolhaDePagamentoFuncionario ")
        sql.AppendLine("       INNER JOIN EventoFolhaDePagamento ON EventoFolhaDePagamento.Cd_PessoaUsuaria = EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        sql.AppendLine("	              And EventoFolhaDePagamento.Cd_EventoFolhaDePagamento = EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento")
        ' The join to ContaAReceber is inner. An event with no Cd_ContaAReceber, or one pointing
        ' to a missing account, yields no temp row, and the batch changes nothing.
        sql.AppendLine("	   INNER JOIN ContaAReceber ON ContaAReceber.Cd_PessoaUsuaria = EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        sql.AppendLine("	              And ContaAReceber.Cd_ContaAReceber = EventoFolhaDePagamentoFuncionario.Cd_ContaAReceber")
        sql.AppendLine("WHERE  EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento = @CdFolhaDePagamento")
        sql.AppendLine("       And EventoFolhaDePagamentoFuncionario.Cd_Funcionario = @CdFuncionario")
        sql.AppendLine("       And EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento = @CdEventoFolhaDePagamento")
        sql.AppendLine("	   And EventoFolhaDePagamento.No_TipoEventoFolhaDePagamento = 2 --RECEBIMENTO DE CONTA")
        sql.AppendLine("")
        ' The counter is advanced only when an INCLUSAO row exists, and only after SELECT INTO has
        ' captured the current value. An ALTERACAO run leaves the counter untouched.
        sql.AppendLine("IF EXISTS(SELECT * FROM #RegistroAEditar WHERE Ds_Edicao = 'INCLUSAO')")
        sql.AppendLine("UPDATE SequenciadorGeral")
        sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("WHERE  SequenciadorGeral.Nm_Atributo = 'No_Recebimento'")
        sql.AppendLine("")
        ' The new receipt gets fixed codes for document type and receipt type, and today's date
        ' without time for both dates. The event value becomes both the received and the amortised
        ' amount, with zero days late, zero interest and zero penalty.
        sql.AppendLine("INSERT INTO Recebimento")
        sql.AppendLine("      (Cd_PessoaUsuaria")
        sql.AppendLine("      ,No_Recebimento")
        sql.AppendLine("      ,Tp_DocDebito")
        sql.AppendLine("      ,Cd_TipoRecebimento")
        sql.AppendLine("      ,Dt_Recebimento")
        sql.AppendLine("      ,Vl_Recebimento")
        sql.AppendLine("      ,Qt_DiasAtraso")
        sql.AppendLine("      ,Vl_Amortizacao")
        sql.AppendLine("      ,Vl_JurosRec")
        sql.AppendLine("      ,Tx_MoraRec")
        sql.AppendLine("      ,Dt_Lancamento")
        sql.AppendLine("      ,Cd_ContaAReceber)")
        sql.AppendLine("SELECT Cd_PessoaUsuaria")
        sql.AppendLine("      ,No_Recebimento")
        sql.AppendLine("      ,10                       --Tp_DocDebito")
        sql.AppendLine("      ,200                      --Cd_TipoRecebimento")
        sql.AppendLine("      ,Convert(Date, Getdate()) --Dt_Recebimento")
        sql.AppendLine("      ,Vl_Evento                --Vl_Recebimento")
        sql.AppendLine("      ,0                        --Qt_DiasAtraso")
        sql.AppendLine("      ,Vl_Evento                --Vl_Amortizacao")
        sql.AppendLine("      ,0                        --Vl_JurosRec")
        sql.AppendLine("      ,0                        --Tx_MoraRec")
        sql.AppendLine("      ,Convert(Date, Getdate()) --Dt_Lancamento")
        sql.AppendLine("      ,Cd_ContaAReceber")
        sql.AppendLine("FROM   #RegistroAEditar")
        sql.AppendLine("WHERE  Ds_Edicao = 'INCLUSAO'")
        sql.AppendLine("")
        ' Links the event to the new receipt, so a later run for the same event takes the
        ' ALTERACAO path instead of creating another receipt.
        sql.AppendLine("UPDATE EventoFolhaDePagamentoFuncionario")
        sql.AppendLine("SET    No_Recebimento = #RegistroAEditar.No_Recebimento")
        sql.AppendLine("FROM   #RegistroAEditar")
        sql.AppendLine("       INNER JOIN EventoFolhaDePagamentoFuncionario ON EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria = #RegistroAEditar.Cd_PessoaUsuaria")
        sql.AppendLine("	              And EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento = #RegistroAEditar.Cd_FolhaDePagamento")
        sql.AppendLine("				  And EventoFolhaDePagamentoFuncionario.Cd_Funcionario = #RegistroAEditar.Cd_Funcionario")
        sql.AppendLine("				  And EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento = #RegistroAEditar.Cd_EventoFolhaDePagamento")
        sql.AppendLine("WHERE  Ds_Edicao = 'INCLUSAO'")
        sql.AppendLine("")
        ' For ALTERACAO, the receipt is located by user and by the number already on the event.
        ' Both its received and amortised amounts are set to the current event value.
        sql.AppendLine("UPDATE Recebimento")
        sql.AppendLine("SET    Vl_Recebimento = Vl_Evento")
        sql.AppendLine("      ,Vl_Amortizacao = Vl_Evento")
        sql.AppendLine("FROM   #RegistroAEditar")
        sql.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = #RegistroAEditar.Cd_PessoaUsuaria")
        sql.AppendLine("	              And Recebimento.No_Recebimento = #RegistroAEditar.No_Recebimento")
        sql.AppendLine("WHERE  Ds_Edicao = 'ALTERACAO'")
        sql.AppendLine("")
        ' Vl_Pagamentos is the sum of every receipt of the account, not only those made by
        ' payroll. It is recomputed after the insert or change, so it includes this one.
        sql.AppendLine("UPDATE ContaAReceber")
        sql.AppendLine("SET    Vl_Pagamentos = (SELECT IsNull(Sum(Vl_Recebimento),0)")
        sql.AppendLine("                        FROM   Recebimento")
        sql.AppendLine("						WHERE  Recebimento.Cd_PessoaUsuaria = #RegistroAEditar.Cd_PessoaUsuaria")
        sql.AppendLine("						       And Recebimento.Cd_ContaAReceber = #RegistroAEditar.Cd_ContaAReceber)")
        sql.AppendLine("FROM   #RegistroAEditar")
        sql.AppendLine("       INNER JOIN ContaAReceber ON ContaAReceber.Cd_PessoaUsuaria = #RegistroAEditar.Cd_PessoaUsuaria")
        sql.AppendLine("	              And ContaAReceber.Cd_ContaAReceber = #RegistroAEditar.Cd_ContaAReceber")
        sql.AppendLine("")
        ' Runs as a separate statement so it reads the Vl_Pagamentos just written. Debit 300 with
        ' payments 120 gives balance 180 and situation 2. Payments of 0 give situation 1, and
        ' payments of 300 give balance 0 and situation 3. Payments above the debit give a negative
        ' balance and situation 2.
        sql.AppendLine("UPDATE ContaAReceber")
        sql.AppendLine("SET    Vl_Saldo = Vl_Debito - Vl_Pagamentos,")
        sql.AppendLine("       No_SituacaoPagamento =  Case When Vl_Pagamentos = 0 Then 1 -- Pendente")
        sql.AppendLine("	                                When Vl_Debito = Vl_Pagamentos Then 3 -- Liquidado")
        sql.AppendLine("	                                Else 2 -- Pago parcial")
        sql.AppendLine("							   End")
        sql.AppendLine("FROM   #RegistroAEditar")
        sql.AppendLine("       INNER JOIN ContaAReceber ON ContaAReceber.Cd_PessoaUsuaria = #RegistroAEditar.Cd_PessoaUsuaria")
        sql.AppendLine("	              And ContaAReceber.Cd_ContaAReceber = #RegistroAEditar.Cd_ContaAReceber")
        sql.AppendLine("")
        sql.AppendLine("IF OBJECT_ID('tempdb..#RegistroAEditar') IS NOT NULL")
        sql.AppendLine("DROP TABLE #RegistroAEditar")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' String SQL para excluir EventoFolhaDePagamentoFuncionarioDespesaEContraPartida 
    ''' seja ItemDespesa, 
    ''' EventoFolhaDePagamentoFuncionario relacão entre a despessa e a folha de pagameto.
    ''' </summary>
    Friend Shared Function _excluirEventoFolhaDePagamentoFuncionarioDespesaEContraPartidaSql(CdPessoaUsuaria As Integer,
                                                                                             CdFolhaDePagamento As Integer,
                                                                                             CdFuncionario As Integer,
                                                                                             CdEventoFolhaDePagamento As Integer) As String
        ' Removes one event's expense line: the event row, then its ItemDespesa, then the Despesa
        ' total. The keys are copied to #TempAExcluir first because deleting the event row erases
        ' the link (No_ItemDespesa and Cd_SeqDespesa) that the item delete needs.
        Dim sql As New StringBuilder
        sql.AppendLine("-- Se existir as tabelas temporária, exclui")
        sql.AppendLine("IF OBJECT_ID('tempdb..#TempAExcluir') IS NOT NULL")
        sql.AppendLine("DROP TABLE #TempAExcluir")
        sql.AppendLine("SELECT EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        sql.AppendLine("      ,EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento")
        sql.AppendLine("	  ,EventoFolhaDePagamentoFuncionario.Cd_Funcionario")
        sql.AppendLine("	  ,EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento")
        sql.AppendLine("	  ,ItemDespesa.No_ItemDespesa")
        sql.AppendLine("	  ,ItemDespesa.Cd_SeqDespesa")
        sql.AppendLine("	  ,Despesa.No_Despesa")
        sql.AppendLine("INTO   #TempAExcluir")
        ' The joins are inner, so an event that never got an item, or whose item is gone, is not
        ' captured, and this batch then deletes nothing at all. No event type is checked here.
        sql.AppendLine("FROM   EventoFolhaDePagamentoFuncionario")
        sql.AppendLine("       INNER JOIN ItemDespesa ON ItemDespesa.Cd_PessoaUsuaria = EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        sql.AppendLine("	              And ItemDespesa.No_ItemDespesa = EventoFolhaDePagamentoFuncionario.No_ItemDespesa")
        sql.AppendLine("				  And ItemDespesa.Cd_SeqDespesa = EventoFolhaDePagamentoFuncionario.Cd_SeqDespesa")
        sql.AppendLine("	   INNER JOIN Despesa ON Despesa.Cd_PessoaUsuaria = ItemDespesa.Cd_PessoaUsuaria")
        ' The Despesa is reached through the item's Cd_SeqDespesa. Its No_Despesa is saved so the
        ' total update below can find it by the same key the inclusion batch uses.
        sql.AppendLine("	              And Despesa.Cd_SeqDespesa = ItemDespesa.Cd_SeqDespesa")
        sql.AppendLine("WHERE  EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento = @CdFolhaDePagamento")
        sql.AppendLine("       And EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento = @CdEventoFolhaDePagamento")
        sql.AppendLine("	   And EventoFolhaDePagamentoFuncionario.Cd_Funcionario  = @CdFuncionario")
        sql.AppendLine("")
        ' Both deletes take their keys from the temp table, so the event row can go first without
        ' losing the way to its item.
        sql.AppendLine("DELETE EventoFolhaDePagamentoFuncionario")
        sql.AppendLine("FROM   #TempAExcluir")
        sql.AppendLine("       INNER JOIN EventoFolhaDePagamentoFuncionario ON EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria = #TempAExcluir.Cd_PessoaUsuaria")
        sql.AppendLine("	              And EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento = #TempAExcluir.Cd_FolhaDePagamento")
        sql.AppendLine("				  And EventoFolhaDePagamentoFuncionario.Cd_Funcionario = #TempAExcluir.Cd_Funcionario")
        sql.AppendLine("				  And EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento = #TempAExcluir.Cd_EventoFolhaDePagamento")
        sql.AppendLine("")
        sql.AppendLine("DELETE ItemDespesa")
        sql.AppendLine("FROM   #TempAExcluir")
        sql.AppendLine("       INNER JOIN ItemDespesa ON ItemDespesa.Cd_PessoaUsuaria = #TempAExcluir.Cd_PessoaUsuaria")
        sql.AppendLine("	              And ItemDespesa.No_ItemDespesa = #TempAExcluir.No_ItemDespesa")
        sql.AppendLine("				  And ItemDespesa.Cd_SeqDespesa = #TempAExcluir.Cd_SeqDespesa")
        sql.AppendLine("")
        ' Recomputes the Despesa total from the items that remain. Items of 100 and 50 with the 50
        ' deleted leave 100, and with no items left IsNull gives 0.
        sql.AppendLine("UPDATE Despesa")
        sql.AppendLine("SET    Vl_Total = (SELECT IsNull(Sum(Vl_Lancamento),0)")
        sql.AppendLine("                   FROM   ItemDespesa ")
        sql.AppendLine("				   WHERE  ItemDespesa.Cd_PessoaUsuaria = Despesa.Cd_PessoaUsuaria ")
        sql.AppendLine("				          And ItemDespesa.Cd_SeqDespesa = Despesa.Cd_SeqDespesa)")
        sql.AppendLine("FROM   #TempAExcluir")
        sql.AppendLine("       INNER JOIN Despesa ON Despesa.Cd_PessoaUsuaria = #TempAExcluir.Cd_PessoaUsuaria")
        sql.AppendLine("	              And Despesa.No_Despesa = #TempAExcluir.No_Despesa")
        sql.AppendLine("")
        sql.AppendLine("IF OBJECT_ID('tempdb..#TempAExcluir') IS NOT NULL")
        sql.AppendLine("DROP TABLE #TempAExcluir")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' String SQL para excluir EventoFolhaDePagamentoFuncionarioRecebimentoEContaAReceber 
    ''' seja Recebimento, 
    ''' EventoFolhaDePagamentoFuncionario relacão entre a ContaAReceber e a folha de pagameto.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Codigo da pessoaUsuaria</param>
    ''' <param name="CdFolhaDePagamento">Codigo da FolhaDePagamento</param>
    ''' <param name="CdEventoFolhaDePagamento">Codigo da EventoFolhaDePagamentoFuncionario</param>
    ''' <param name="CdFuncionario">Valor para ser identificado um registro específico</param>
    ''' <remarks>Possui a integração com parâmetro do objeto local do banco de dados</remarks>
    Friend Shared Function _excluirEventoFolhaDePagamentoFuncionarioRecebimentoEContaAReceberSql(CdPessoaUsuaria As Integer,
                                                                                                 CdFolhaDePagamento As Integer,
                                                                                                 CdFuncionario As Integer,
                                                                                                 CdEventoFolhaDePagamento As Integer) As String
        ' Removes one receipt-type event (type 2) together with its Recebimento, then recomputes
        ' the ContaAReceber it paid. The keys, including No_Recebimento and Cd_ContaAReceber, are
        ' saved to the temp table before the event row is deleted, because the later statements
        ' need them.
        Dim sql As New StringBuilder
        sql.AppendLine("IF OBJECT_ID('tempdb..#RegistroAExcluir') IS NOT NULL")
        sql.AppendLine("DROP TABLE #RegistroAExcluir")
        sql.AppendLine("")
        sql.AppendLine("SELECT EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria,")
        sql.AppendLine("	   EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento,")
        sql.AppendLine("	   EventoFolhaDePagamentoFuncionario.Cd_Funcionario,")
        sql.AppendLine("	   EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento,")
        sql.AppendLine("	   EventoFolhaDePagamentoFuncionario.Cd_ContaAReceber,")
        sql.AppendLine("	   EventoFolhaDePagamentoFuncionario.No_Recebimento")
        sql.AppendLine("INTO   #RegistroAExcluir")
        sql.AppendLine("FROM   EventoFolhaDePagamentoFuncionario ")
        sql.AppendLine("       INNER JOIN EventoFolhaDePagamento ON EventoFolhaDePagamento.Cd_PessoaUsuaria = EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        sql.AppendLine("	              And EventoFolhaDePagamento.Cd_EventoFolhaDePagamento = EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento")
        ' The join to ContaAReceber is inner, so an event whose account no longer exists is not
        ' captured and is not deleted either.
        sql.AppendLine("	   INNER JOIN ContaAReceber ON ContaAReceber.Cd_PessoaUsuaria = EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        sql.AppendLine("	              And ContaAReceber.Cd_ContaAReceber = EventoFolhaDePagamentoFuncionario.Cd_ContaAReceber")
        sql.AppendLine("WHERE  EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento = @CdFolhaDePagamento")
        sql.AppendLine("       And EventoFolhaDePagamentoFuncionario.Cd_Funcionario = @CdFuncionario")
        sql.AppendLine("       And EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento = @CdEventoFolhaDePagamento")
        sql.AppendLine("	   And EventoFolhaDePagamento.No_TipoEventoFolhaDePagamento = 2--RECEBIMENTO DE CONTA")
        sql.AppendLine("")
        sql.AppendLine("DELETE EventoFolhaDePagamentoFuncionario")
        sql.AppendLine("FROM   #RegistroAExcluir")
        sql.AppendLine("       INNER JOIN EventoFolhaDePagamentoFuncionario ON EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria = #RegistroAExcluir.Cd_PessoaUsuaria")
        sql.AppendLine("	              And EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento = #RegistroAExcluir.Cd_FolhaDePagamento")
        sql.AppendLine("				  And EventoFolhaDePagamentoFuncionario.Cd_Funcionario = #RegistroAExcluir.Cd_Funcionario")
        sql.AppendLine("				  And EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento = #RegistroAExcluir.Cd_EventoFolhaDePagamento")
        sql.AppendLine("")
        ' A NULL No_Recebimento in the temp row matches no receipt, so an event that never got a
        ' receipt loses only its own row.
        sql.AppendLine("DELETE Recebimento")
        sql.AppendLine("FROM   #RegistroAExcluir")
        sql.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = #RegistroAExcluir.Cd_PessoaUsuaria")
        sql.AppendLine("				  And Recebimento.No_Recebimento = #RegistroAExcluir.No_Recebimento")
        sql.AppendLine("")
        ' Here the subquery is tied to the ContaAReceber row being updated. The sum excludes the
        ' receipt just deleted, so paying 120 of 300 and then deleting that receipt brings
        ' Vl_Pagamentos back to 0.
        sql.AppendLine("UPDATE ContaAReceber")
        sql.AppendLine("SET    Vl_Pagamentos = (SELECT IsNull(Sum(Vl_Recebimento),0)")
        sql.AppendLine("                        FROM   Recebimento")
        sql.AppendLine("						WHERE  Recebimento.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        sql.AppendLine("						       And Recebimento.Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber)")
        sql.AppendLine("FROM   #RegistroAExcluir")
        sql.AppendLine("       INNER JOIN ContaAReceber ON ContaAReceber.Cd_PessoaUsuaria = #RegistroAExcluir.Cd_PessoaUsuaria")
        sql.AppendLine("	              And ContaAReceber.Cd_ContaAReceber = #RegistroAExcluir.Cd_ContaAReceber")
        sql.AppendLine("")
        ' Runs as a separate statement so it reads the new Vl_Pagamentos. With payments back at 0,
        ' the balance becomes the full debit and the situation returns to 1.
        sql.AppendLine("UPDATE ContaAReceber")
        sql.AppendLine("SET    Vl_Saldo = Vl_Debito - Vl_Pagamentos,")
        sql.AppendLine("       No_SituacaoPagamento =  Case When Vl_Pagamentos = 0 Then 1 -- Pendente")
        sql.AppendLine("	                                When Vl_Debito = Vl_Pagamentos Then 3 -- Liquidado")
        sql.AppendLine("	                                Else 2 -- Pago parcial")
        sql.AppendLine("							   End")
        sql.AppendLine("FROM   #RegistroAExcluir")
        sql.AppendLine("       INNER JOIN ContaAReceber ON ContaAReceber.Cd_PessoaUsuaria = #RegistroAExcluir.Cd_PessoaUsuaria")
        sql.AppendLine("	              And ContaAReceber.Cd_ContaAReceber = #RegistroAExcluir.Cd_ContaAReceber")
        sql.AppendLine("")
        sql.AppendLine("IF OBJECT_ID('tempdb..#RegistroAExcluir') IS NOT NULL")
        sql.AppendLine("DROP TABLE #RegistroAExcluir")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' String SQL para excluir EventoFolhaDePagamentoFuncionarioDiferencaCaixa
    ''' 
    ''' EventoFolhaDePagamentoFuncionario relacão entre Caixa e a folha de pagameto.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Codigo da pessoaUsuaria</param>
    ''' <param name="CdFolhaDePagamento">Codigo da FolhaDePagamento</param>
    ''' <param name="CdEventoFolhaDePagamento">Codigo da EventoFolhaDePagamentoFuncionario</param>
    ''' <param name="CdFuncionario">Valor para ser identificado um registro específico</param>
    ''' <remarks>Possui a integração com parâmetro do objeto local do banco de dados</remarks>
    Friend Shared Function _excluirEventoFolhaDePagamentoFuncionarioDiferencaCaixaSql(CdPessoaUsuaria As Integer,
                                                                                          CdFolhaDePagamento As Integer,
                                                                                          CdFuncionario As Integer,
                                                                                          CdEventoFolhaDePagamento As Integer) As String
        ' Removes one event of any type for the employee, then releases the employee's Caixa rows
        ' for this payroll. The event key is kept in the temp table so the Caixa update can still
        ' find the employee and payroll after the event row is gone.
        Dim sql As New StringBuilder
        sql.AppendLine("IF OBJECT_ID('tempdb..#RegistroAExcluir') IS NOT NULL")
        sql.AppendLine("DROP TABLE #RegistroAExcluir")
        sql.AppendLine("")
        sql.AppendLine("SELECT EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria,")
        sql.AppendLine("	   EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento,")
        sql.AppendLine("	   EventoFolhaDePagamentoFuncionario.Cd_Funcionario,")
        sql.AppendLine("	   EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento")
        sql.AppendLine("INTO   #RegistroAExcluir")
        sql.AppendLine("FROM   EventoFolhaDePagamentoFuncionario ")
        sql.AppendLine("       INNER JOIN EventoFolhaDePagamento ON EventoFolhaDePagamento.Cd_PessoaUsuaria = EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        sql.AppendLine("	              And EventoFolhaDePagamento.Cd_EventoFolhaDePagamento = EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento")
        sql.AppendLine("WHERE  EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento = @CdFolhaDePagamento")
        sql.AppendLine("       And EventoFolhaDePagamentoFuncionario.Cd_Funcionario = @CdFuncionario")
        sql.AppendLine("       And EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento = @CdEventoFolhaDePagamento")
        sql.AppendLine("")
        sql.AppendLine("DELETE EventoFolhaDePagamentoFuncionario")
        sql.AppendLine("FROM   #RegistroAExcluir")
        sql.AppendLine("       INNER JOIN EventoFolhaDePagamentoFuncionario ON EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria = #RegistroAExcluir.Cd_PessoaUsuaria")
        sql.AppendLine("	              And EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento = #RegistroAExcluir.Cd_FolhaDePagamento")
        sql.AppendLine("				  And EventoFolhaDePagamentoFuncionario.Cd_Funcionario = #RegistroAExcluir.Cd_Funcionario")
        sql.AppendLine("				  And EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento = #RegistroAExcluir.Cd_EventoFolhaDePagamento")
        sql.AppendLine("")
        ' Clears Cd_FolhaDePagamento on every Caixa row of this user, employee and payroll, not
        ' only on rows tied to the deleted event. The Caixa rows stay, only unlinked. If no event
        ' matched, the temp table is empty and Caixa is not touched.
        sql.AppendLine("UPDATE Caixa")
        sql.AppendLine("SET    Cd_FolhaDePagamento = NULL")
        sql.AppendLine("FROM   #RegistroAExcluir")
        sql.AppendLine("       INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = #RegistroAExcluir.Cd_PessoaUsuaria")
        sql.AppendLine("	              And Caixa.Cd_Funcionario = #RegistroAExcluir.Cd_Funcionario")
        sql.AppendLine("	              And Caixa.Cd_FolhaDePagamento = #RegistroAExcluir.Cd_FolhaDePagamento")
        sql.AppendLine("")
        sql.AppendLine("IF OBJECT_ID('tempdb..#RegistroAExcluir') IS NOT NULL")
        sql.AppendLine("DROP TABLE #RegistroAExcluir")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Atualizar a folha de pagamento resumo de saldo depois de relacionar a diferença de caixa 
    ''' Geração ou atualização de ContaAPagar ou Vale
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Codigo da pessoaUsuaria</param>
    ''' <param name="CdFolhaDePagamento">Codigo da FolhaDePagamento</param>
    ''' <param name="DtLancamento">Data de lancamento da Contas a Pagar e Vale</param>
    ''' <param name="CdFuncionario">Valor para ser identificado um registro específico</param>
    ''' <remarks>Possui a integração com parâmetro do objeto local do banco de dados</remarks>
    Friend Shared Function _atualizarFolhaDePagamentoSql(CdPessoaUsuaria As Integer,
                                                         CdFolhaDePagamento As Integer,
                                                         CdFuncionario As Integer,
                                                         DtLancamento As Date) As String
        ' Recalculates one employee's totals on a payroll, then matches a document to the sign of
        ' the balance. A positive balance creates or updates a ContaAPagar, and a negative one
        ' creates or updates a Vale. The document that no longer fits is unlinked and deleted.
        ' @DtLancamento dates the new documents.
        Dim sql As New StringBuilder
        sql.AppendLine("IF OBJECT_ID('tempdb..#TempFolhaDePagamentoFuncionario') IS NOT NULL")
        sql.AppendLine("DROP TABLE #TempFolhaDePagamentoFuncionario")
        sql.AppendLine("UPDATE FolhaDePagamentoFuncionario")
        ' Vl_Salario sums type 1 events, Vl_Descontos sums type 3 events, and Vl_ContaRecebida is
        ' the absolute value of the type 2 sum. Each is 0 when there are no such events. Type 2
        ' events totalling -300 or +300 both give 300.
        sql.AppendLine("SET    Vl_Salario = (SELECT IsNull(Sum(EventoFolhaDePagamentoFuncionario.Vl_Evento),0)")
        sql.AppendLine("                     FROM   EventoFolhaDePagamentoFuncionario")
        sql.AppendLine("					        INNER JOIN EventoFolhaDePagamento ON EventoFolhaDePagamento.Cd_PessoaUsuaria = EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        sql.AppendLine("							           And EventoFolhaDePagamento.Cd_EventoFolhaDePagamento = EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento")
        sql.AppendLine("					 WHERE  EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria = FolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        sql.AppendLine("					        And EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento = FolhaDePagamentoFuncionario.Cd_FolhaDePagamento")
        sql.AppendLine("							And EventoFolhaDePagamentoFuncionario.Cd_Funcionario = FolhaDePagamentoFuncionario.Cd_Funcionario")
        sql.AppendLine("							And EventoFolhaDePagamento.No_TipoEventoFolhaDePagamento = 1 ) --DESPESA")
        sql.AppendLine("	   ,Vl_Descontos = (SELECT IsNull(Sum(EventoFolhaDePagamentoFuncionario.Vl_Evento),0)")
        sql.AppendLine("                        FROM   EventoFolhaDePagamentoFuncionario")
        sql.AppendLine("					           INNER JOIN EventoFolhaDePagamento ON EventoFolhaDePagamento.Cd_PessoaUsuaria = EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        sql.AppendLine("							              And EventoFolhaDePagamento.Cd_EventoFolhaDePagamento = EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento")
        sql.AppendLine("					    WHERE  EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria = FolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        sql.AppendLine("					           And EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento = FolhaDePagamentoFuncionario.Cd_FolhaDePagamento")
        sql.AppendLine("							   And EventoFolhaDePagamentoFuncionario.Cd_Funcionario = FolhaDePagamentoFuncionario.Cd_Funcionario")
        sql.AppendLine("							   And EventoFolhaDePagamento.No_TipoEventoFolhaDePagamento = 3) --ESTORNO DE DESPESA")
        sql.AppendLine("	   ,Vl_ContaRecebida = (SELECT IsNull(ABS(Sum(EventoFolhaDePagamentoFuncionario.Vl_Evento)),0)")
        sql.AppendLine("                            FROM   EventoFolhaDePagamentoFuncionario")
        sql.AppendLine("					               INNER JOIN EventoFolhaDePagamento ON EventoFolhaDePagamento.Cd_PessoaUsuaria = EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        sql.AppendLine("							                  And EventoFolhaDePagamento.Cd_EventoFolhaDePagamento = EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento")
        sql.AppendLine("					        WHERE  EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria = FolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        sql.AppendLine("					               And EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento = FolhaDePagamentoFuncionario.Cd_FolhaDePagamento")
        sql.AppendLine("							       And EventoFolhaDePagamentoFuncionario.Cd_Funcionario = FolhaDePagamentoFuncionario.Cd_Funcionario")
        sql.AppendLine("							       And EventoFolhaDePagamento.No_TipoEventoFolhaDePagamento = 2) ---RECEBIMENTO DE CONTA")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_FolhaDePagamento = @CdFolhaDePagamento")
        sql.AppendLine("	   And Cd_Funcionario = @CdFuncionario")
        sql.AppendLine("")
        ' Runs as a separate statement so it reads the totals just written. Salary 1000, received
        ' 300 and descontos 50 give 1000 - 300 + 50 = 750. Vl_Descontos is added, not subtracted.
        sql.AppendLine("UPDATE FolhaDePagamentoFuncionario")
        sql.AppendLine("SET    Vl_Saldo = Vl_Salario - Vl_ContaRecebida + (Vl_Descontos)")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_FolhaDePagamento = @CdFolhaDePagamento")
        sql.AppendLine("	   And Cd_Funcionario = @CdFuncionario")
        sql.AppendLine("")
        ' A payable is inserted only for a positive balance on a row that has none yet. Its number
        ' is the counter text plus Parametro.No_BD, converted to integer and read before the
        ' counter is advanced. Type 4 is labelled Outros, debit and open balance both equal the
        ' saldo, both dates are @DtLancamento, and the document text is "Folha :" plus the payroll
        ' code.
        sql.AppendLine("Insert Into ContaAPagar(")
        sql.AppendLine("            Cd_PessoaUsuaria,")
        sql.AppendLine("			No_ContasAPagar,")
        sql.AppendLine("			Cd_Pessoa,")
        sql.AppendLine("			Cd_TipoContaAPagar,")
        sql.AppendLine("			Vl_Debito,")
        sql.AppendLine("			Vl_SaldoDebito,")
        sql.AppendLine("			Ic_LancamentoFeitoPeloSistema,")
        sql.AppendLine("			Dt_Lancamento,")
        sql.AppendLine("			Dt_Vencimento,")
        sql.AppendLine("            Id_DocumentoFornecedor,")
        sql.AppendLine("			No_Situacao)")
        sql.AppendLine("Select      Cd_PessoaUsuaria,")
        sql.AppendLine("            (Select Convert(Integer,Convert(Varchar,No_Sequencial) + Convert(Varchar,No_BD))")
        sql.AppendLine("             From  SequenciadorGeral,Parametro")
        sql.AppendLine("             Where Nm_Atributo = 'No_ContasAPagar')  As No_Sequencial,")
        sql.AppendLine("			 Cd_Funcionario,")
        sql.AppendLine("			 4 As Cd_TipoContaAPagar, --Outros")
        sql.AppendLine("			 Vl_Saldo,")
        sql.AppendLine("			 Vl_Saldo,")
        sql.AppendLine("			 1 As Ic_LancamentoFeitoPeloSistema,")
        sql.AppendLine("			 @DtLancamento As Dt_Lancamento,")
        sql.AppendLine("			 @DtLancamento As Dt_Vencimento,")
        sql.AppendLine("             'Folha :' + Convert(Varchar,@CdFolhaDePagamento),")
        sql.AppendLine("			 1 As No_Situacao --Pendente    ")
        sql.AppendLine("FROM   FolhaDePagamentoFuncionario")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_FolhaDePagamento = @CdFolhaDePagamento")
        sql.AppendLine("	   And Cd_Funcionario = @CdFuncionario")
        sql.AppendLine("	   And FolhaDePagamentoFuncionario.Vl_Saldo > 0")
        sql.AppendLine("	   And FolhaDePagamentoFuncionario.No_ContasAPagar IS NULL")
        sql.AppendLine("")
        ' Reads the same counter value again, still not advanced, so the employee row gets the
        ' same number the insert just used. Moving the counter increment above this statement
        ' would link the row to a number one ahead of the payable.
        sql.AppendLine("UpDate FolhaDePagamentoFuncionario")
        sql.AppendLine("Set    No_ContasAPagar = (Select Convert(Integer,Convert(Varchar,No_Sequencial) + Convert(Varchar,No_BD))")
        sql.AppendLine("                          From   SequenciadorGeral, Parametro")
        sql.AppendLine("                          Where Nm_Atributo = 'No_ContasAPagar')")
        sql.AppendLine("WHERE Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("      And Cd_FolhaDePagamento = @CdFolhaDePagamento")
        sql.AppendLine("      And Cd_Funcionario = @CdFuncionario")
        sql.AppendLine("      And FolhaDePagamentoFuncionario.Vl_Saldo > 0")
        sql.AppendLine("      And FolhaDePagamentoFuncionario.No_ContasAPagar IS NULL")
        sql.AppendLine("")
        ' The counter is advanced only after both reads above, and only when the balance is
        ' positive.
        sql.AppendLine("IF EXISTS(Select Cd_FolhaDePagamento FROM   FolhaDePagamentoFuncionario")
        sql.AppendLine("          WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("                 And Cd_FolhaDePagamento = @CdFolhaDePagamento")
        sql.AppendLine("	             And Cd_Funcionario = @CdFuncionario")
        sql.AppendLine("	             And FolhaDePagamentoFuncionario.Vl_Saldo > 0)")
        sql.AppendLine("UPDATE SequenciadorGeral")
        sql.AppendLine("SET No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("WHERE  Nm_Atributo = 'No_ContasAPagar'")
        sql.AppendLine("")
        ' Refreshes the debit and open balance of every ContaAPagar linked to a row with a
        ' positive balance. The join is not limited by the parameters, so rows of other employees
        ' and payrolls are also rewritten from their own current saldo. A balance that moves from
        ' 750 to 900 updates the existing payable to 900 instead of creating another.
        sql.AppendLine("UpDate ContaAPagar")
        sql.AppendLine("Set    Cd_Pessoa = FolhaDePagamentoFuncionario.Cd_Funcionario ")
        sql.AppendLine("      ,Vl_Debito = FolhaDePagamentoFuncionario.Vl_Saldo")
        sql.AppendLine("	  ,Vl_SaldoDebito = FolhaDePagamentoFuncionario.Vl_Saldo")
        sql.AppendLine("FROM   ContaAPagar")
        ' A payable is matched by both its number and the user, so equal numbers under different
        ' users are kept apart.
        sql.AppendLine("       INNER JOIN FolhaDePagamentoFuncionario On FolhaDePagamentoFuncionario.No_ContasAPagar = ContaAPagar.No_ContasAPagar")
        sql.AppendLine("                                             And FolhaDePagamentoFuncionario.Cd_PessoaUsuaria = ContaAPagar.Cd_PessoaUsuaria")
        sql.AppendLine("WHERE  FolhaDePagamentoFuncionario.Vl_Saldo > 0")
        sql.AppendLine("")
        ' An advance is created for a negative balance on a row with no Vale yet, with the amount
        ' made positive; saldo -200 gives Vl_Vale 200. Its number comes from the 'Cd_Vale' counter
        ' in the same read, link, advance order as the payable. Because of the inner join to
        ' Pessoa, an employee without a Pessoa row gets no Vale inserted.
        sql.AppendLine("Insert Into Vale(")
        sql.AppendLine("            Cd_PessoaUsuaria,")
        sql.AppendLine("            Cd_Vale,")
        sql.AppendLine("            Cd_Cliente,")
        sql.AppendLine("            Vl_Vale,")
        sql.AppendLine("            Ds_Vale,")
        sql.AppendLine("            Dt_Vale)")
        sql.AppendLine("Select  FolhaDePagamentoFuncionario.Cd_PessoaUsuaria,")
        sql.AppendLine("        (Select Convert(Integer,Convert(Varchar,No_Sequencial) + Convert(Varchar,No_BD))")
        sql.AppendLine("         From  SequenciadorGeral,Parametro")
        sql.AppendLine("         Where Nm_Atributo = 'Cd_Vale')  As Cd_Vale,")
        sql.AppendLine("		 FolhaDePagamentoFuncionario.Cd_Funcionario,")
        sql.AppendLine("		 FolhaDePagamentoFuncionario.Vl_Saldo * -1,")
        sql.AppendLine("		 'FOLHA PG ' + Convert(Varchar,FolhaDePagamentoFuncionario.Cd_FolhaDePagamento) + ', ' + RTrim(Pessoa.Nm_Pessoa) As Ds_Vale,")
        sql.AppendLine("		 @DtLancamento As Dt_Vale")
        sql.AppendLine("FROM    FolhaDePagamentoFuncionario")
        sql.AppendLine("        INNER JOIN Pessoa On Pessoa.Cd_Pessoa = FolhaDePagamentoFuncionario.Cd_Funcionario ")
        sql.AppendLine("WHERE   Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("        And Cd_FolhaDePagamento = @CdFolhaDePagamento")
        sql.AppendLine("	    And Cd_Funcionario = @CdFuncionario")
        sql.AppendLine("	    And FolhaDePagamentoFuncionario.Vl_Saldo < 0")
        sql.AppendLine("	    And FolhaDePagamentoFuncionario.Cd_Vale IS NULL")
        sql.AppendLine("")
        sql.AppendLine("UpDate FolhaDePagamentoFuncionario")
        sql.AppendLine("Set    Cd_Vale = (Select Convert(Integer,Convert(Varchar,No_Sequencial) + Convert(Varchar,No_BD))")
        sql.AppendLine("                  From  SequenciadorGeral,Parametro")
        sql.AppendLine("                  Where Nm_Atributo = 'Cd_Vale')")
        sql.AppendLine("WHERE Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("      And Cd_FolhaDePagamento = @CdFolhaDePagamento")
        sql.AppendLine("      And Cd_Funcionario = @CdFuncionario")
        sql.AppendLine("      And FolhaDePagamentoFuncionario.Vl_Saldo < 0")
        sql.AppendLine("      And FolhaDePagamentoFuncionario.Cd_Vale IS NULL")
        sql.AppendLine("")
        ' The 'Cd_Vale' counter is advanced after the Vale insert and the link have both read it,
        ' and only when the balance is negative.
        sql.AppendLine("IF EXISTS(SELECT * FROM   FolhaDePagamentoFuncionario")
        sql.AppendLine("          WHERE   Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("                  And Cd_FolhaDePagamento = @CdFolhaDePagamento")
        sql.AppendLine("	              And Cd_Funcionario = @CdFuncionario")
        sql.AppendLine("	              And FolhaDePagamentoFuncionario.Vl_Saldo < 0)")
        sql.AppendLine("UpDate SequenciadorGeral")
        sql.AppendLine("Set    No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("Where  Nm_Atributo = 'Cd_Vale'")
        sql.AppendLine("")
        ' Like the ContaAPagar refresh, this join covers every linked row with a negative balance,
        ' not only this employee's.
        sql.AppendLine("UpDate Vale")
        sql.AppendLine("Set    Cd_Cliente = FolhaDePagamentoFuncionario.Cd_Funcionario")
        sql.AppendLine("      ,Vl_Vale = FolhaDePagamentoFuncionario.Vl_Saldo * -1")
        sql.AppendLine("FROM   Vale")
        sql.AppendLine("       INNER JOIN FolhaDePagamentoFuncionario On FolhaDePagamentoFuncionario.Cd_Vale = Vale.Cd_Vale")
        sql.AppendLine("                                              And FolhaDePagamentoFuncionario.Cd_PessoaUsuaria = Vale.Cd_PessoaUsuaria")
        sql.AppendLine("WHERE  FolhaDePagamentoFuncionario.Vl_Saldo < 0")
        ' Snapshots the employee's row, with its current ContaAPagar and Vale numbers, before the
        ' links are cleared below. The later deletes find the documents through this copy, because
        ' the live row no longer holds the numbers.
        sql.AppendLine("Select Cd_PessoaUsuaria")
        sql.AppendLine("      ,Cd_FolhaDePagamento")
        sql.AppendLine("      ,Cd_Funcionario")
        sql.AppendLine("      ,Vl_Saldo")
        sql.AppendLine("      ,No_ContasAPagar")
        sql.AppendLine("      ,Cd_Vale")
        sql.AppendLine("INTO  #TempFolhaDePagamentoFuncionario")
        sql.AppendLine("From  FolhaDePagamentoFuncionario")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_FolhaDePagamento = @CdFolhaDePagamento")
        sql.AppendLine("	   And Cd_Funcionario = @CdFuncionario")
        sql.AppendLine("")
        ' A balance of 0 or less no longer needs a payable, so the link is cleared. For example, a
        ' balance that moved from 750 to -50 drops its payable here, while the Vale above has just
        ' been created.
        sql.AppendLine("UpDate FolhaDePagamentoFuncionario")
        sql.AppendLine("Set    No_ContasAPagar = NULL")
        sql.AppendLine("FROM   FolhaDePagamentoFuncionario")
        sql.AppendLine("WHERE  FolhaDePagamentoFuncionario.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And FolhaDePagamentoFuncionario.Cd_FolhaDePagamento = @CdFolhaDePagamento")
        sql.AppendLine("       And FolhaDePagamentoFuncionario.Cd_Funcionario = @CdFuncionario")
        sql.AppendLine("       And FolhaDePagamentoFuncionario.Vl_Saldo <= 0")
        sql.AppendLine("       And (Not FolhaDePagamentoFuncionario.No_ContasAPagar IS NULL)")
        sql.AppendLine("")
        ' Deletes the payable whose number was saved in the snapshot when the saved balance is 0
        ' or below. Saved rows with a NULL number match nothing.
        sql.AppendLine("Delete ContaAPagar")
        sql.AppendLine("FROM   ContaAPagar")
        sql.AppendLine("       INNER JOIN #TempFolhaDePagamentoFuncionario On #TempFolhaDePagamentoFuncionario.No_ContasAPagar = ContaAPagar.No_ContasAPagar")
        sql.AppendLine("                                                  And #TempFolhaDePagamentoFuncionario.Cd_PessoaUsuaria = ContaAPagar.Cd_PessoaUsuaria")
        sql.AppendLine("WHERE  #TempFolhaDePagamentoFuncionario.Vl_Saldo <= 0")
        sql.AppendLine("")
        ' Advances follow the mirror rule: a balance of 0 or more clears Cd_Vale, and the delete
        ' below removes that Vale. At exactly 0, both the payable and the advance are removed.
        sql.AppendLine("UpDate FolhaDePagamentoFuncionario")
        sql.AppendLine("Set    Cd_Vale = NULL")
        sql.AppendLine("WHERE Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("      And Cd_FolhaDePagamento = @CdFolhaDePagamento")
        sql.AppendLine("      And Cd_Funcionario = @CdFuncionario")
        sql.AppendLine("      And FolhaDePagamentoFuncionario.Vl_Saldo >= 0")
        sql.AppendLine("	  And Not FolhaDePagamentoFuncionario.Cd_Vale IS NULL")
        sql.AppendLine("")
        sql.AppendLine("Delete Vale")
        sql.AppendLine("FROM   Vale")
        sql.AppendLine("       INNER JOIN #TempFolhaDePagamentoFuncionario On #TempFolhaDePagamentoFuncionario.Cd_Vale = Vale.Cd_Vale")
        sql.AppendLine("                                And #TempFolhaDePagamentoFuncionario.Cd_PessoaUsuaria = Vale.Cd_PessoaUsuaria")
        sql.AppendLine("WHERE  #TempFolhaDePagamentoFuncionario.Vl_Saldo >= 0")
        sql.AppendLine("")
        ' Drops the snapshot at the end, so a later batch on the same connection can create it
        ' again.
        sql.AppendLine("IF OBJECT_ID('tempdb..#TempFolhaDePagamentoFuncionario') IS NOT NULL")
        sql.AppendLine("DROP TABLE #TempFolhaDePagamentoFuncionario")

        Return sql.ToString
    End Function

    Friend Shared Function _excluriFolhaDePagamentoFuncionarioValeEContaAPagarSql(CdPessoaUsuaria As Integer,
                                                                                  CdFolhaDePagamento As Integer,
                                                                                  CdFuncionario As Integer) As String
        ' Deletes an employee's row from a payroll together with its ContaAPagar and Vale. The
        ' row's document numbers are copied to the temp table first, because the employee row is
        ' deleted before the documents and would otherwise take the numbers with it.
        Dim sql As New StringBuilder
        sql.AppendLine("IF OBJECT_ID('tempdb..#TempFolhaDePagamentoFuncionario') IS NOT NULL")
        sql.AppendLine("DROP TABLE #TempFolhaDePagamentoFuncionario")
        sql.AppendLine("Select Cd_PessoaUsuaria")
        sql.AppendLine("      ,Cd_FolhaDePagamento")
        sql.AppendLine("      ,Cd_Funcionario")
        sql.AppendLine("      ,No_ContasAPagar")
        sql.AppendLine("      ,Cd_Vale")
        sql.AppendLine("INTO  #TempFolhaDePagamentoFuncionario")
        sql.AppendLine("From  FolhaDePagamentoFuncionario")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_FolhaDePagamento = @CdFolhaDePagamento")
        sql.AppendLine("	   And Cd_Funcionario = @CdFuncionario")
        sql.AppendLine("")
        ' The employee row is deleted through the snapshot, which holds exactly the rows selected
        ' by the three parameters.
        sql.AppendLine("Delete FolhaDePagamentoFuncionario")
        sql.AppendLine("FROM   FolhaDePagamentoFuncionario")
        sql.AppendLine("       INNER JOIN #TempFolhaDePagamentoFuncionario On #TempFolhaDePagamentoFuncionario.Cd_PessoaUsuaria = FolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        sql.AppendLine("                                                  And #TempFolhaDePagamentoFuncionario.Cd_FolhaDePagamento = FolhaDePagamentoFuncionario.Cd_FolhaDePagamento")
        sql.AppendLine("                                                  And #TempFolhaDePagamentoFuncionario.Cd_Funcionario = FolhaDePagamentoFuncionario.Cd_Funcionario")
        ' Documents are matched by user and by the number in the snapshot. A NULL number matches
        ' nothing, so an employee that had only a payable, only an advance, or neither loses only
        ' what exists.
        sql.AppendLine("Delete ContaAPagar")
        sql.AppendLine("FROM   ContaAPagar")
        sql.AppendLine("       INNER JOIN #TempFolhaDePagamentoFuncionario On #TempFolhaDePagamentoFuncionario.Cd_PessoaUsuaria = ContaAPagar.Cd_PessoaUsuaria")
        sql.AppendLine("                                                  And #TempFolhaDePagamentoFuncionario.No_ContasAPagar = ContaAPagar.No_ContasAPagar")
        sql.AppendLine("Delete Vale")
        sql.AppendLine("FROM   Vale")
        sql.AppendLine("       INNER JOIN #TempFolhaDePagamentoFuncionario On #TempFolhaDePagamentoFuncionario.Cd_PessoaUsuaria = Vale.Cd_PessoaUsuaria")
        sql.AppendLine("                                                   And #TempFolhaDePagamentoFuncionario.Cd_Vale = Vale.Cd_Vale")
        sql.AppendLine("IF OBJECT_ID('tempdb..#TempFolhaDePagamentoFuncionario') IS NOT NULL")
        sql.AppendLine("DROP TABLE #TempFolhaDePagamentoFuncionario")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Método acessório para a validação de alteração ou exclusão da contaApagar gerada pela Folha de pagemento
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Codigo da pessoaUsuaria</param>
    ''' <param name="CdFolhaDePagamento">Codigo da FolhaDePagamento</param>
    ''' <param name="CdFuncionario">Valor para ser identificado um registro específico</param>
    ''' <remarks>Possui a integração com parâmetro do objeto local do banco de dados</remarks>
    Friend Shared Function _validarAlteracaoExclusaoDaContaAPagarSQL(CdPessoaUsuaria As Integer, CdFolhaDePagamento As Integer, Optional CdFuncionario As Integer = 0) As String
        ' Returns one message row per payable linked to the payroll whose Vl_Pagamentos is not 0,
        ' such as "Já houve pagamento para a conta: " followed by its number. An empty result
        ' means no linked payable has received payments. Passing CdFuncionario as 0 checks every
        ' employee of the payroll.
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT 'Já houve pagamento para a conta: ' + Convert(Varchar,ContaAPagar.No_ContasAPagar) As Ds_ValidacaoAlteração")
        sql.AppendLine("FROM   ContaAPagar")
        sql.AppendLine("       INNER JOIN FolhaDePagamentoFuncionario On FolhaDePagamentoFuncionario.No_ContasAPagar = ContaAPagar.No_ContasAPagar")
        sql.AppendLine("WHERE  FolhaDePagamentoFuncionario.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        sql.AppendLine("       And FolhaDePagamentoFuncionario.Cd_FolhaDePagamento  =@CdFolhaDePagamento")
        sql.AppendLine("       And FolhaDePagamentoFuncionario.Cd_FolhaDePagamento  =@CdFolhaDePagamento")
        ' The employee filter and its @CdFuncionario placeholder appear only when a nonzero code
        ' is given, so the caller needs to bind @CdFuncionario only in that case.
        If CdFuncionario <> 0 Then
            sql.AppendLine("       And FolhaDePagamentoFuncionario.Cd_Funcionario  = @CdFuncionario")
        End If
        sql.AppendLine("       And ContaAPagar.Vl_Pagamentos <> 0")

        Return sql.ToString
    End Function
#End Region
#Region "Validação na EmpresaUsuaria"
    ''' <summary>
    ''' Retorna que é a ultima data do fechamento mensal 
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Codigo da PessoaUsuaria</param>
    Friend Shared Function _obterUltimoFechamentoDiarioNaTabelaEmpresaUsuarioSQL(CdPessoaUsuaria As Integer) As String
        ' Returns Dt_UltimoFechamento from the user's EmpresaUsuaria row. If no such row exists,
        ' the result is empty rather than a NULL value.
        Dim sql As New StringBuilder
        sql.AppendLine("Select Dt_UltimoFechamento")
        sql.AppendLine("From   EmpresaUsuaria")
        sql.AppendLine("Where  EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")

        Return sql.ToString
    End Function

#End Region
#Region "Verificações"


    ''' <summary>
    ''' Verificar a diferença de valor totalizador do evento com os itens lançado para o centro de lucro.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Codigo da pessoaUsuaria</param>
    ''' <param name="CdFolhaDePagamento">Codigo da FolhaDePagamento</param>
    ''' <remarks>Possui a integração com parâmetro do objeto local do banco de dados</remarks>
    Friend Shared Function _verificarDiferencaDeValorEntreVlItemDespesaEVlEventoSql(CdPessoaUsuaria As Integer, CdFolhaDePagamento As Integer) As String
        ' For one payroll, returns the sum of the ItemDespesa lines of the Despesa linked by
        ' No_Despesa, and the sum of its employees' event values. Equal sums, such as 1500 and
        ' 1500, mean the expense lines match the events; any gap shows a difference for the caller
        ' to act on.
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT   FolhaDePagamento.Cd_PessoaUsuaria,")
        sql.AppendLine("         FolhaDePagamento.Cd_FolhaDePagamento,")
        sql.AppendLine("         FolhaDePagamento.No_Despesa,")
        ' IsNull wraps each subquery, so a payroll whose Despesa has no items reports
        ' Vl_ItemDespesa 0 rather than NULL, and a difference can still be computed.
        sql.AppendLine("         IsNull((SELECT Sum(ItemDespesa.Vl_Lancamento)")
        sql.AppendLine("                 FROM Despesa")
        sql.AppendLine("                 INNER JOIN ItemDespesa ON ItemDespesa.Cd_PessoaUsuaria = Despesa.Cd_PessoaUsuaria")
        sql.AppendLine("		                                And ItemDespesa.Cd_SeqDespesa = Despesa.Cd_SeqDespesa")
        sql.AppendLine("                 WHERE Despesa.Cd_PessoaUsuaria = FolhaDePagamento.Cd_PessoaUsuaria")
        sql.AppendLine("                       And Despesa.No_Despesa = FolhaDePagamento.No_Despesa),0) As Vl_ItemDespesa,")
        sql.AppendLine("         IsNull((SELECT Sum(EventoFolhaDePagamentoFuncionario.Vl_Evento)")
        sql.AppendLine("                 FROM FolhaDePagamentoFuncionario")
        sql.AppendLine("		         INNER JOIN EventoFolhaDePagamentoFuncionario ON EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria = FolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        sql.AppendLine("                                                              And EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento = FolhaDePagamentoFuncionario.Cd_FolhaDePagamento")
        sql.AppendLine("                                                              And EventoFolhaDePagamentoFuncionario.Cd_Funcionario = FolhaDePagamentoFuncionario.Cd_Funcionario")
        ' The inner join to ContaGerencial drops events whose Cd_ContaGerencial has no matching
        ' account, so only events with an existing account count. No event type is filtered, so
        ' every type with an account is summed.
        sql.AppendLine("                 INNER JOIN ContaGerencial ON ContaGerencial.Cd_PessoaUsuaria = EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        sql.AppendLine("                                           And ContaGerencial.Cd_ContaGerencial = EventoFolhaDePagamentoFuncionario.Cd_ContaGerencial")
        sql.AppendLine("                 WHERE FolhaDePagamentoFuncionario.Cd_PessoaUsuaria = FolhaDePagamento.Cd_PessoaUsuaria")
        sql.AppendLine("		               And FolhaDePagamentoFuncionario.Cd_FolhaDePagamento = FolhaDePagamento.Cd_FolhaDePagamento),0) As Vl_Evento")
        sql.AppendLine("FROM    FolhaDePagamento")
        sql.AppendLine("WHERE   FolhaDePagamento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("        And FolhaDePagamento.Cd_FolhaDePagamento = @CdFolhaDePagamento")

        Return sql.ToString
    End Function
#End Region

End Class
