' Builds the SQL text used by the data layer for the Parametro configuration table, the
' Monitoramento/LogErros sync log, schema inspection, and the creation of sync triggers on
' arbitrary tables. Every method is Shared, keeps no state, and only returns a string, so the
' caller opens the connection, binds any @-parameters and runs the command. The Parametro
' statements have no WHERE clause and therefore act on every row of the table. The trigger
' builders take a table name and a key-column list, and they emit triggers that share two things:
' the SequenciadorGeral row 'Id_Sincronizacao' as the id source, and the Parametro flag
' Ic_UtilizaSinconizacaoDoBancoDeDados as an on/off switch.
Imports System.Text

Partial Class ParametroDALSQL

  Friend Shared Function _consultarSQLSelectIdentificador() As String
    Dim strSql As New StringBuilder

    Return strSql.ToString
  End Function

  ''' <summary>
  ''' Reads every configuration column of Parametro, plus BINARY_CHECKSUM(*) as No_CheckSum, using
  ''' the same expression as _obterNoCheckSumSQLSelect so the two checksum values can be compared.
  ''' The query has no WHERE clause, so every row of the table is returned.
  ''' </summary>
  Friend Shared Function _consultarSQLSelect() As String
    Dim strSql As New StringBuilder

    strSql.AppendLine("SELECT ")
    strSql.AppendLine("       Parametro.Ic_UtilizaSinconizacaoDoBancoDeDados,")
    strSql.AppendLine("       Parametro.No_BD,")
    strSql.AppendLine("       Parametro.No_UltimaAtualizacao,")
    strSql.AppendLine("       Parametro.No_UltimaAtualizacaoEnviada,")
    strSql.AppendLine("       Parametro.No_UltimaAtualizacaoRecebida,")
    strSql.AppendLine("       Parametro.No_UltimaCorrecaoAplicada,")
    strSql.AppendLine("       Parametro.No_UltimaExclusaoLidaLocalProcessadaServidor,")
    strSql.AppendLine("       Parametro.No_UltimaExclusaoLidaServidorProcessadaLocal,")
    strSql.AppendLine("       Parametro.No_VersaoBD,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaNfe,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaPermitidaPDV,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaPermitidaRetFiscal,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaPermitidaRetGerencial,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaPermitidaSincronizador,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaPermitidaPDV5,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaPermitidaRetGerencial5,")
    strSql.AppendLine("       Parametro.Ic_PermitirSomenteCaixaSequencial1,")
    strSql.AppendLine("       Parametro.Ic_UtilizaGatecash,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaPermitidaGAB,")
    strSql.AppendLine("       Parametro.Ic_UtilizaSincronizacaoAdministradoraFidelidade,")
    strSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    strSql.AppendLine("FROM   Parametro")

    Return strSql.ToString
  End Function

  ''' <summary>
  ''' Returns text identical to _consultarSQLSelect, so adding or removing a column means editing
  ''' both methods to keep readers that share a column mapping consistent.
  ''' </summary>
  Friend Shared Function _obterSQLSelect() As String
    Dim strSql As New StringBuilder

    strSql.AppendLine("SELECT ")
    strSql.AppendLine("       Parametro.Ic_UtilizaSinconizacaoDoBancoDeDados,")
    strSql.AppendLine("       Parametro.No_BD,")
    strSql.AppendLine("       Parametro.No_UltimaAtualizacao,")
    strSql.AppendLine("       Parametro.No_UltimaAtualizacaoEnviada,")
    strSql.AppendLine("       Parametro.No_UltimaAtualizacaoRecebida,")
    strSql.AppendLine("       Parametro.No_UltimaCorrecaoAplicada,")
    strSql.AppendLine("       Parametro.No_UltimaExclusaoLidaLocalProcessadaServidor,")
    strSql.AppendLine("       Parametro.No_UltimaExclusaoLidaServidorProcessadaLocal,")
    strSql.AppendLine("       Parametro.No_VersaoBD,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaNfe,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaPermitidaPDV,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaPermitidaRetFiscal,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaPermitidaRetGerencial,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaPermitidaSincronizador,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaPermitidaPDV5,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaPermitidaRetGerencial5,")
    strSql.AppendLine("       Parametro.Ic_PermitirSomenteCaixaSequencial1,")
    strSql.AppendLine("       Parametro.Ic_UtilizaGatecash,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaPermitidaGAB,")
    strSql.AppendLine("       Parametro.Ic_UtilizaSincronizacaoAdministradoraFidelidade,")
    strSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    strSql.AppendLine("FROM   Parametro")

    Return strSql.ToString
  End Function

  ''' <summary>
  ''' Lists the same twenty columns, but No_BD comes first and there is no No_CheckSum column, so
  ''' code that reads by ordinal or expects the checksum cannot reuse this text.
  ''' </summary>
  Friend Shared Function _existeSQLSelect() As String
    Dim strSql As New StringBuilder

    strSql.AppendLine("SELECT ")
    strSql.AppendLine("       Parametro.No_BD,")
    strSql.AppendLine("       Parametro.Ic_UtilizaSinconizacaoDoBancoDeDados,")
    strSql.AppendLine("       Parametro.No_UltimaAtualizacao,")
    strSql.AppendLine("       Parametro.No_UltimaAtualizacaoEnviada,")
    strSql.AppendLine("       Parametro.No_UltimaAtualizacaoRecebida,")
    strSql.AppendLine("       Parametro.No_UltimaCorrecaoAplicada,")
    strSql.AppendLine("       Parametro.No_UltimaExclusaoLidaLocalProcessadaServidor,")
    strSql.AppendLine("       Parametro.No_UltimaExclusaoLidaServidorProcessadaLocal,")
    strSql.AppendLine("       Parametro.No_VersaoBD,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaNfe,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaPermitidaPDV,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaPermitidaRetFiscal,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaPermitidaRetGerencial,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaPermitidaSincronizador,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaPermitidaPDV5,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaPermitidaRetGerencial5,")
    strSql.AppendLine("       Parametro.Ic_PermitirSomenteCaixaSequencial1,")
    strSql.AppendLine("       Parametro.Ic_UtilizaGatecash,")
    strSql.AppendLine("       Parametro.No_VersaoMinimaPermitidaGAB,")
    strSql.AppendLine("       Parametro.Ic_UtilizaSincronizacaoAdministradoraFidelidade")
    strSql.AppendLine("FROM   Parametro")

    Return strSql.ToString
  End Function

  ''' <summary>
  ''' BINARY_CHECKSUM(*) is computed over all columns of the row, including any not named in the
  ''' lists above, so this value reflects the whole row and not only the configuration fields.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect() As String
    Dim strSql As New StringBuilder

    strSql.AppendLine("SELECT ")
    strSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    strSql.AppendLine("FROM   Parametro")

    Return strSql.ToString
  End Function

  ''' <summary>
  ''' Each of the twenty columns has a parameter with the same name prefixed by @, so the caller
  ''' must add all twenty parameters before executing the insert.
  ''' </summary>
  Friend Shared Function _consultarSQLInsert() As String
    Dim strSql As New StringBuilder

    strSql.AppendLine("INSERT INTO Parametro")
    strSql.AppendLine("           (Ic_UtilizaSinconizacaoDoBancoDeDados")
    strSql.AppendLine("           ,No_BD")
    strSql.AppendLine("           ,No_UltimaAtualizacao")
    strSql.AppendLine("           ,No_UltimaAtualizacaoEnviada")
    strSql.AppendLine("           ,No_UltimaAtualizacaoRecebida")
    strSql.AppendLine("           ,No_UltimaCorrecaoAplicada")
    strSql.AppendLine("           ,No_UltimaExclusaoLidaLocalProcessadaServidor")
    strSql.AppendLine("           ,No_UltimaExclusaoLidaServidorProcessadaLocal")
    strSql.AppendLine("           ,No_VersaoBD")
    strSql.AppendLine("           ,No_VersaoMinimaNfe")
    strSql.AppendLine("           ,No_VersaoMinimaPermitidaPDV")
    strSql.AppendLine("           ,No_VersaoMinimaPermitidaRetFiscal")
    strSql.AppendLine("           ,No_VersaoMinimaPermitidaRetGerencial")
    strSql.AppendLine("           ,No_VersaoMinimaPermitidaSincronizador")
    strSql.AppendLine("           ,No_VersaoMinimaPermitidaPDV5")
    strSql.AppendLine("           ,No_VersaoMinimaPermitidaRetGerencial5")
    strSql.AppendLine("           ,Ic_PermitirSomenteCaixaSequencial1")
    strSql.AppendLine("           ,Ic_UtilizaGatecash")
    strSql.AppendLine("           ,No_VersaoMinimaPermitidaGAB")
    strSql.AppendLine("           ,Ic_UtilizaSincronizacaoAdministradoraFidelidade)")
    strSql.AppendLine("VALUES")
    strSql.AppendLine("           (@Ic_UtilizaSinconizacaoDoBancoDeDados")
    strSql.AppendLine("           ,@No_BD")
    strSql.AppendLine("           ,@No_UltimaAtualizacao")
    strSql.AppendLine("           ,@No_UltimaAtualizacaoEnviada")
    strSql.AppendLine("           ,@No_UltimaAtualizacaoRecebida")
    strSql.AppendLine("           ,@No_UltimaCorrecaoAplicada")
    strSql.AppendLine("           ,@No_UltimaExclusaoLidaLocalProcessadaServidor")
    strSql.AppendLine("           ,@No_UltimaExclusaoLidaServidorProcessadaLocal")
    strSql.AppendLine("           ,@No_VersaoBD")
    strSql.AppendLine("           ,@No_VersaoMinimaNfe")
    strSql.AppendLine("           ,@No_VersaoMinimaPermitidaPDV")
    strSql.AppendLine("           ,@No_VersaoMinimaPermitidaRetFiscal")
    strSql.AppendLine("           ,@No_VersaoMinimaPermitidaRetGerencial")
    strSql.AppendLine("           ,@No_VersaoMinimaPermitidaSincronizador")
    strSql.AppendLine("           ,@No_VersaoMinimaPermitidaPDV5")
    strSql.AppendLine("           ,@No_VersaoMinimaPermitidaRetGerencial5")
    strSql.AppendLine("           ,@Ic_PermitirSomenteCaixaSequencial1")
    strSql.AppendLine("           ,@Ic_UtilizaGatecash")
    strSql.AppendLine("           ,@No_VersaoMinimaPermitidaGAB")
    strSql.AppendLine("           ,@Ic_UtilizaSincronizacaoAdministradoraFidelidade)")

    Return strSql.ToString
  End Function

  ''' <summary>
  ''' With no WHERE clause, every row of Parametro receives the same values; the parameter names
  ''' match the insert, so one parameter set can serve both statements.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String
    Dim strSql As New StringBuilder

    strSql.AppendLine("Update Parametro")
    strSql.AppendLine("SET    Ic_UtilizaSinconizacaoDoBancoDeDados = @Ic_UtilizaSinconizacaoDoBancoDeDados")
    strSql.AppendLine("      ,No_BD = @No_BD")
    strSql.AppendLine("      ,No_UltimaAtualizacao = @No_UltimaAtualizacao")
    strSql.AppendLine("      ,No_UltimaAtualizacaoEnviada = @No_UltimaAtualizacaoEnviada")
    strSql.AppendLine("      ,No_UltimaAtualizacaoRecebida = @No_UltimaAtualizacaoRecebida")
    strSql.AppendLine("      ,No_UltimaCorrecaoAplicada = @No_UltimaCorrecaoAplicada")
    strSql.AppendLine("      ,No_UltimaExclusaoLidaLocalProcessadaServidor = @No_UltimaExclusaoLidaLocalProcessadaServidor")
    strSql.AppendLine("      ,No_UltimaExclusaoLidaServidorProcessadaLocal = @No_UltimaExclusaoLidaServidorProcessadaLocal")
    strSql.AppendLine("      ,No_VersaoBD = @No_VersaoBD")
    strSql.AppendLine("      ,No_VersaoMinimaNfe = @No_VersaoMinimaNfe")
    strSql.AppendLine("      ,No_VersaoMinimaPermitidaPDV = @No_VersaoMinimaPermitidaPDV")
    strSql.AppendLine("      ,No_VersaoMinimaPermitidaRetFiscal = @No_VersaoMinimaPermitidaRetFiscal")
    strSql.AppendLine("      ,No_VersaoMinimaPermitidaRetGerencial = @No_VersaoMinimaPermitidaRetGerencial")
    strSql.AppendLine("      ,No_VersaoMinimaPermitidaSincronizador = @No_VersaoMinimaPermitidaSincronizador")
    strSql.AppendLine("      ,No_VersaoMinimaPermitidaPDV5 = @No_VersaoMinimaPermitidaPDV5")
    strSql.AppendLine("      ,No_VersaoMinimaPermitidaRetGerencial5 = @No_VersaoMinimaPermitidaRetGerencial5")
    strSql.AppendLine("      ,Ic_PermitirSomenteCaixaSequencial1 = @Ic_PermitirSomenteCaixaSequencial1")
    strSql.AppendLine("      ,Ic_UtilizaGatecash = @Ic_UtilizaGatecash")
    strSql.AppendLine("      ,No_VersaoMinimaPermitidaGAB = @No_VersaoMinimaPermitidaGAB")
    strSql.AppendLine("      ,Ic_UtilizaSincronizacaoAdministradoraFidelidade = @Ic_UtilizaSincronizacaoAdministradoraFidelidade")

    Return strSql.ToString
  End Function

  ''' <summary>
  ''' With no WHERE clause, this statement empties the whole table.
  ''' </summary>
  Friend Shared Function _consultarSQLDelete() As String
    Dim strSql As New StringBuilder

    strSql.AppendLine("DELETE ")
    strSql.AppendLine("FROM   Parametro")

    Return strSql.ToString
  End Function

  ''' <summary>
  ''' GETDATE() is evaluated by the database server, so the result is the server's clock and not the
  ''' client machine's clock.
  ''' </summary>
  Friend Shared Function ObterSQLDataHoraNoServidor() As String
    Dim strSQL As New StringBuilder

    strSQL.AppendLine("Select GetDate()")

    Return strSQL.ToString
  End Function

  ''' <summary>
  ''' The query returns No_UltimaAtualizacaoRecebida and not No_UltimaAtualizacao, and it returns
  ''' one row per Parametro row.
  ''' </summary>
  Friend Shared Function ObterNoUltimaAtualizacao() As String
    Dim strSQL As New StringBuilder

    strSQL.AppendLine("Select No_UltimaAtualizacaoRecebida")
    strSQL.AppendLine("From   Parametro")

    Return strSQL.ToString
  End Function

  ''' <summary>
  ''' IsNull covers the empty-table case, where Max is NULL and the result becomes 1; when the
  ''' maximum is 41 the result is 42. The column alias is spelled IdLogsErros, so any reader that
  ''' looks the value up by name must use that exact spelling.
  ''' </summary>
  Friend Shared Function ObterIdLogErros() As String
    Dim strSQL As New StringBuilder

    strSQL.AppendLine("Select IsNull(Max(IdLogErros),0) + 1 As IdLogsErros")
    strSQL.AppendLine("From LogErros")

    Return strSQL.ToString
  End Function

  Friend Shared Function AtualizarLogNoBancoBrivilioSQL(IdCliente As Integer, IdModuloSistema As Integer, IdLogErros As Integer, pDsErro As String, IcResultado As Boolean) As String
    Dim strSQL As New StringBuilder

    strSQL.AppendLine("UPDATE Monitoramento")
    strSQL.AppendLine("Set    DtUltimaSincronizacao = GETDATE()")
    ' Append is used instead of AppendLine, so both SET items end up on one line; the leading
    ' spaces of the second item keep the literal 1 separated from the comma that follows it.
    If IcResultado = True Then
      strSQL.Append("       ,IcResultadoUltimaSincronizacao =").Append(1)
      strSQL.Append("       ,DtUltimaSincronizacaoSemErro = GETDATE()")
    Else
      strSQL.Append("       ,IcResultadoUltimaSincronizacao =").Append(0)
    End If
    ' Ends the SET line so that the WHERE clause starts on its own line.
    strSQL.AppendLine("")
    strSQL.AppendLine("WHERE  IdCliente = @IdCliente")
    strSQL.AppendLine("")
    ' Inserts a log row only when a message is given. When IcResultado is also True, the DELETE
    ' that follows matches this new row as well, because it filters on the same module and client.
    If pDsErro <> String.Empty Then
      strSQL.AppendLine("INSERT INTO LogErros")
      strSQL.AppendLine("       (IdLogErros")
      strSQL.AppendLine("       ,IdCliente")
      strSQL.AppendLine("       ,IdModuloSistema")
      strSQL.AppendLine("       ,DsErro")
      strSQL.AppendLine("       ,DtLogErros)")
      strSQL.AppendLine("VALUES")
      ' The three ids go into the text as integer literals, each followed by a line break, while
      ' the message text is passed as the @pDsErro parameter.
      strSQL.Append("        (").Append(IdLogErros)
      strSQL.AppendLine("")
      strSQL.Append("         ,").Append(IdCliente)
      strSQL.AppendLine("")
      strSQL.Append("        ,").Append(IdModuloSistema)
      strSQL.AppendLine("")
      strSQL.Append("        ,@pDsErro")
      strSQL.Append("        ,GETDATE())")
    End If

    ' On success, the batch removes all logged errors for this module and client.
    If IcResultado = True Then
      strSQL.AppendLine("")
      strSQL.AppendLine("Delete From  LogErros")
      ' AppendLine writes the clause and then a line break, so the number begins the next line,
      ' for example "Where  IdModuloSistema =" then "3       And IdCliente =" then "7". SQL Server
      ' treats the line break as ordinary whitespace.
      strSQL.AppendLine("Where  IdModuloSistema =").Append(IdModuloSistema)
      strSQL.AppendLine("       And IdCliente =").Append(IdCliente)
    End If
    Return strSQL.ToString
  End Function

  Friend Shared Function ComandoAtualizarUltimaAtualizacaoNaTabelaParamtroSQL()
    Dim strSQL As New StringBuilder

    strSQL.AppendLine("UpDate Parametro")
    strSQL.AppendLine("Set    No_UltimaAtualizacao = @NoUltimaAtualizacao")

    Return strSQL.ToString
  End Function

  Friend Shared Function ComandoAtualizarUltimaAtualizacaoRecebidaNaTabelaParamtroSQL()
    Dim strSQL As New StringBuilder

    strSQL.AppendLine("UpDate Parametro")
    strSQL.AppendLine("Set    No_UltimaAtualizacaoRecebida = @NoUltimaAtualizacao")

    Return strSQL.ToString
  End Function

  Friend Shared Function ComandoAtualizarUltimaAtualizacaoEnviadaNaTabelaParamtroSQL()
    Dim strSQL As New StringBuilder

    strSQL.AppendLine("UpDate Parametro")
    strSQL.AppendLine("Set    No_UltimaAtualizacaoEnviada = @NoUltimaAtualizacao")

    Return strSQL.ToString
  End Function

  Friend Shared Function ComandoAtualizarUltimaExclusaoLidaServidorProcessadaLocalNaTabelaParamtroSQL()
    Dim strSQL As New StringBuilder

    strSQL.AppendLine("UpDate Parametro")
    strSQL.AppendLine("Set    No_UltimaExclusaoLidaServidorProcessadaLocal = @NoUltimaAtualizacao")

    Return strSQL.ToString
  End Function

  Friend Shared Function ComandoAtualizarUltimaExclusaoLidaLocalProcessadaServidorNaTabelaParamtroSQL()
    Dim strSQL As New StringBuilder

    strSQL.AppendLine("UpDate Parametro")
    strSQL.AppendLine("Set    No_UltimaExclusaoLidaLocalProcessadaServidor = @NoUltimaAtualizacao")

    Return strSQL.ToString
  End Function

  Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
    Dim strSql As New StringBuilder

    Return strSql.ToString
  End Function

  Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
    Dim strSql As New StringBuilder

    Return strSql.ToString
  End Function

  Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
    Dim strSql As New StringBuilder

    Return strSql.ToString
  End Function

  Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
    Dim strSql As New StringBuilder

    Return strSql.ToString
  End Function

  ''' <summary>
  ''' Coalesce turns a NULL version into 0. An empty table yields no row at all, though, so the
  ''' caller must handle a missing result separately.
  ''' </summary>
  Friend Shared Function _ObterComandoNoVersaoDoSistemaNoBancoSql() As String
    Dim strSql As New StringBuilder

    strSql.AppendLine("Select Coalesce(No_VersaoBD,0) As No_VersaoBD")
    strSql.AppendLine("From   Parametro")

    Return strSql.ToString

  End Function

  Friend Shared Function _ObterComandoAtualizarNoVersaoDoSistemaNoBancoSql() As String
    Dim strSql As New StringBuilder

    strSql.AppendLine("UpDate Parametro")
    strSql.AppendLine("Set    No_VersaoBD =@NoVersaoDoSistema")

    Return strSql.ToString

  End Function

  ''' <summary>
  ''' Idempotent: the nullable bit column Ic_Sincronizado is added only when INFORMATION_SCHEMA
  ''' lists no such column for that table name, so running the command twice changes nothing.
  ''' NmTabela is written both inside a quoted literal and after ALTER TABLE, so it must be a bare
  ''' table name; "Produto" produces TABLE_NAME = 'Produto' and Alter Table Produto. The existence
  ''' check does not filter by schema.
  ''' </summary>
  Friend Shared Function _verificaSeNaoExistirCampoIcSincronizadoCriaSQL(NmTabela As String)
    Dim strSql As New StringBuilder

    strSql.AppendLine("IF Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS")
    strSql.Append("              WHERE TABLE_NAME = '").Append(NmTabela).Append("'")
    strSql.AppendLine("")
    strSql.Append("                     AND COLUMN_NAME = 'Ic_Sincronizado')")
    strSql.AppendLine("")
    strSql.Append("Alter Table ").Append(NmTabela)
    strSql.AppendLine("")
    strSql.AppendLine("Add Ic_Sincronizado bit Null")

    Return strSql.ToString
  End Function

  Friend Shared Function _ObterComandoConsultarConstraintSql(NmTabela As String) As String
    Dim strSQL As New StringBuilder

    strSQL.AppendLine("SELECT 'ALTER TABLE ' + C.name + ' DROP CONSTRAINT ' + A.name As DsExecutar")
    strSQL.AppendLine("FROM   sys.foreign_keys A")
    strSQL.AppendLine("INNER JOIN sys.all_objects B ON B.object_id = A.object_id")
    strSQL.AppendLine("INNER JOIN sys.all_objects C ON C.object_id = A.parent_object_id")
    strSQL.AppendLine("INNER JOIN sys.all_objects D ON D.object_id = A.referenced_object_id")
    strSQL.AppendLine("WHERE  D.name = @NmTabela")

    Return strSQL.ToString
  End Function

  ''' <summary>
  ''' CONSTRAINT_COLUMN_USAGE returns one row per key column, so without Distinct a table with a
  ''' composite key would appear once per column. The join matches on constraint name only.
  ''' </summary>
  Friend Shared Function _obterTabelasQuePossuiChavePrimariaSQL() As String
    Dim strSQL As New StringBuilder

    strSQL.AppendLine("-- Realção das tabelas que possuim chave primária")
    strSQL.AppendLine("SELECT   Distinct")
    strSQL.AppendLine("         A.TABLE_NAME As NmTabela")
    strSQL.AppendLine("FROM     INFORMATION_SCHEMA.TABLE_CONSTRAINTS As A")
    strSQL.AppendLine("         INNER JOIN INFORMATION_SCHEMA.CONSTRAINT_COLUMN_USAGE B ON B.CONSTRAINT_NAME = A.CONSTRAINT_NAME")
    strSQL.AppendLine("WHERE    A.CONSTRAINT_TYPE = 'PRIMARY KEY'")
    strSQL.AppendLine("ORDER BY A.TABLE_NAME")

    Return strSQL.ToString
  End Function

  Friend Shared Function _obterRelacaoDosCamposQueSaoChavePrimariaDaTabelaSQL(NmTabela As String) As String
    Dim strSQL As New StringBuilder

    strSQL.AppendLine("-- Relação dos Campos que são chave primária em uma tabela")
    strSQL.AppendLine("SELECT   B.COLUMN_NAME As NmColuna")
    strSQL.AppendLine("FROM     INFORMATION_SCHEMA.TABLE_CONSTRAINTS As A")
    strSQL.AppendLine("         INNER JOIN INFORMATION_SCHEMA.CONSTRAINT_COLUMN_USAGE B ON B.CONSTRAINT_NAME = A.CONSTRAINT_NAME")
    strSQL.AppendLine("WHERE    A.CONSTRAINT_TYPE = 'PRIMARY KEY'")
    strSQL.AppendLine("         And A.TABLE_NAME = @NmTabela")
    strSQL.AppendLine("         And B.COLUMN_NAME= 'IdPosto'")
    strSQL.AppendLine("UNION ALL")
    strSQL.AppendLine("SELECT   B.COLUMN_NAME As NmColuna")
    strSQL.AppendLine("FROM     INFORMATION_SCHEMA.TABLE_CONSTRAINTS As A")
    strSQL.AppendLine("         INNER JOIN INFORMATION_SCHEMA.CONSTRAINT_COLUMN_USAGE B ON B.CONSTRAINT_NAME = A.CONSTRAINT_NAME")
    strSQL.AppendLine("WHERE    A.CONSTRAINT_TYPE = 'PRIMARY KEY'")
    strSQL.AppendLine("         And A.TABLE_NAME = @NmTabela")
    strSQL.AppendLine("         And B.COLUMN_NAME <> 'IdPosto'")
    strSQL.AppendLine("ORDER BY 1")

    Return strSQL.ToString
  End Function

  ''' <summary>
  ''' Creates trigger dbo.Trigger&lt;NmTabela&gt;_AI, which runs after insert or update and records
  ''' each affected row in Sincronizacao and LogSincronizacao. DsCampoChavesDaTabela is placed
  ''' directly into the ROW_NUMBER ORDER BY, so it must be a valid column list for the inserted
  ''' pseudo-table.
  ''' </summary>
  Friend Shared Function _criarTriggerInclusaoEAlteracaoSQL(NmTabela As String, DsCampoChavesDaTabela As String) As String
    Dim strSQL As New StringBuilder
    ' The expression produced here is placed into the SQL three times, as the Ds_Chave value and
    ' inside both dedupe subqueries, so it must be valid wherever it is evaluated against
    ' inserted.
    Dim DsCampoChavesParaGeracaoDsChaveDeTriggerInsert As String = _dsCampoChavesParaGeracaoDsChaveDeTriggerInsert(DsCampoChavesDaTabela)

    strSQL.AppendLine("CREATE TRIGGER dbo.Trigger" & NmTabela & "_AI")
    strSQL.AppendLine("   ON  " & NmTabela)
    strSQL.AppendLine("   AFTER UPDATE,INSERT")
    strSQL.AppendLine("AS")
    strSQL.AppendLine("   DECLARE @QtLinhas int")
    strSQL.AppendLine("   BEGIN")
    ' The trigger fires once per statement, so @QtLinhas counts every row of that statement and
    ' later advances the sequencer by that amount.
    strSQL.AppendLine("      SET @QtLinhas = (SELECT COUNT(*) FROM inserted)")
    strSQL.AppendLine("      BEGIN")
    strSQL.AppendLine("         INSERT INTO Sincronizacao (Id_Sincronizacao,Ds_Evento,Nm_Tabela,Ds_Chave,Hr_Sincronizacao,Nm_UsuarioDB,No_BinaryChecksum)")
    ' Ids are the current sequencer value plus the row number ordered by key. With a sequencer
    ' value of 100 and three rows, the ids are 101, 102 and 103, and the UPDATE below then moves
    ' the sequencer to 103. UPDLOCK and HOLDLOCK keep the sequencer row locked until the
    ' transaction ends, so concurrent trigger runs wait instead of reading the same value.
    strSQL.AppendLine("         SELECT  (SELECT No_Sequencial FROM SequenciadorGeral WITH (UPDLOCK, HOLDLOCK) WHERE Nm_Atributo = 'Id_Sincronizacao') + Row_number() over(Order by " & DsCampoChavesDaTabela & ") As Id_Sincronizacao,")
    strSQL.AppendLine("                 'AI' As Ds_Evento, ")
    strSQL.AppendLine("                 '" & NmTabela & "' As Nm_Tabela,")
    strSQL.AppendLine("                 " & DsCampoChavesParaGeracaoDsChaveDeTriggerInsert & " As Ds_Chave,")
    ' The insert maps values by position, so this GETDATE() fills Hr_Sincronizacao whatever its
    ' alias says.
    strSQL.AppendLine("                 GETDATE() As Dt_ExclusaoRegistro,")
    strSQL.AppendLine("                 System_User As Nm_UsuarioDB,")
    strSQL.AppendLine("                 BINARY_CHECKSUM (*) As No_BinaryChecksum")
    strSQL.AppendLine("         FROM    Inserted")
    ' Rows are skipped when the login is sAtualizacao5, or when the Parametro flag is 0, NULL or
    ' absent, because IsNull maps an empty subquery to 0.
    strSQL.AppendLine("         WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
    ' A key is queued only if no pending 'AI' row exists for it, or if an 'E' row exists for it,
    ' which keeps repeated updates of one row down to a single pending entry.
    strSQL.AppendLine("                    And ((NOT EXISTS(SELECT B.* FROM Sincronizacao As B WHERE B.Ds_Evento = 'AI' And B.Nm_Tabela = '" & NmTabela & "' And B.Ds_Chave = " & DsCampoChavesParaGeracaoDsChaveDeTriggerInsert & "))")
    strSQL.AppendLine("                          Or EXISTS(SELECT B.* FROM Sincronizacao As B WHERE B.Ds_Evento = 'E'  And B.Nm_Tabela = '" & NmTabela & "' And B.Ds_Chave = " & DsCampoChavesParaGeracaoDsChaveDeTriggerInsert & "))")
    strSQL.AppendLine("")
    ' LogSincronizacao gets every row without the dedupe filter, and it reads the sequencer before
    ' the UPDATE below, so its ids match the ones computed for Sincronizacao.
    strSQL.AppendLine("         INSERT INTO LogSincronizacao (Id_Sincronizacao,Ds_Evento,Nm_Tabela,Ds_Chave,Hr_Sincronizacao,Nm_UsuarioDB,No_BinaryChecksum)")
    strSQL.AppendLine("         SELECT  Distinct")
    strSQL.AppendLine("                 (SELECT No_Sequencial FROM SequenciadorGeral WITH (UPDLOCK, HOLDLOCK) WHERE Nm_Atributo = 'Id_Sincronizacao') + Row_number() over(Order by " & DsCampoChavesDaTabela & ") As Id_Sincronizacao,")
    strSQL.AppendLine("                 'AI' As Ds_Evento, ")
    strSQL.AppendLine("                 '" & NmTabela & "' As Nm_Tabela,")
    strSQL.AppendLine("                 " & DsCampoChavesParaGeracaoDsChaveDeTriggerInsert & " As Ds_Chave,")
    strSQL.AppendLine("                 GETDATE() As Dt_ExclusaoRegistro,")
    strSQL.AppendLine("                 System_User As Nm_UsuarioDB,")
    strSQL.AppendLine("                 BINARY_CHECKSUM (*) As No_BinaryChecksum")
    strSQL.AppendLine("         FROM    Inserted")
    strSQL.AppendLine("         WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
    strSQL.AppendLine("         ")
    strSQL.AppendLine("         --Incrementa o campo Id_Sincronizacao na tabela SequenciadorGeral          ")
    ' This step must stay after both inserts, because running it earlier would shift the ids they
    ' compute. It advances by @QtLinhas even for rows the dedupe filter left out, so ids can skip
    ' numbers.
    strSQL.AppendLine("         UPDATE  SequenciadorGeral")
    strSQL.AppendLine("         SET     No_Sequencial = No_Sequencial + @QtLinhas")
    strSQL.AppendLine("         WHERE   Nm_Atributo = 'Id_Sincronizacao'")
    strSQL.AppendLine("                 And (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
    strSQL.AppendLine("      END")
    strSQL.AppendLine("   END")

    Return strSQL.ToString
  End Function

  ''' <summary>
  ''' Creates trigger dbo.Trigger&lt;NmTabela&gt;_E, which runs after delete. It queues an 'E' event
  ''' for each deleted row, logs it, advances the sequencer, and then removes older pending events
  ''' for the same keys.
  ''' </summary>
  Friend Shared Function _criarTriggerExclusaoSQL(NmTabela As String, DsCampoChavesDaTabela As String) As String
    Dim strSQL As New StringBuilder
    Dim DsCampoChavesParaGeracaoDsChaveDeTriggerDelete As String = _dsCampoChavesParaGeracaoDsChaveDeTriggerDelete(DsCampoChavesDaTabela)

    strSQL.AppendLine("CREATE TRIGGER dbo.Trigger" & NmTabela & "_E")
    strSQL.AppendLine("   ON  " & NmTabela)
    strSQL.AppendLine("   AFTER DELETE")
    strSQL.AppendLine("AS")
    strSQL.AppendLine("   DECLARE @QtLinhas int")
    strSQL.AppendLine("   BEGIN")
    ' @QtLinhas counts the deleted pseudo-table, which has one row per removed row.
    strSQL.AppendLine("      SET @QtLinhas = (SELECT COUNT(*) FROM deleted)")
    strSQL.AppendLine("      BEGIN")
    strSQL.AppendLine("         INSERT INTO Sincronizacao (Id_Sincronizacao,Ds_Evento,Nm_Tabela,Ds_Chave,Hr_Sincronizacao,Nm_UsuarioDB,No_BinaryChecksum)")
    ' The ids come from the same locked sequencer formula as the insert trigger; with a value of
    ' 100 and two deleted rows, the ids are 101 and 102.
    strSQL.AppendLine("         SELECT  (SELECT No_Sequencial FROM SequenciadorGeral WITH (UPDLOCK, HOLDLOCK) WHERE Nm_Atributo = 'Id_Sincronizacao') + Row_number() over(Order by " & DsCampoChavesDaTabela & ") As Id_Sincronizacao,")
    strSQL.AppendLine("                 'E' As Ds_Evento, ")
    strSQL.AppendLine("                 '" & NmTabela & "' As Nm_Tabela,")
    strSQL.AppendLine("                 " & DsCampoChavesParaGeracaoDsChaveDeTriggerDelete & " As Ds_Chave,")
    strSQL.AppendLine("                 GETDATE() As Dt_ExclusaoRegistro,")
    strSQL.AppendLine("                 System_User As Nm_UsuarioDB,")
    strSQL.AppendLine("                 BINARY_CHECKSUM (*) As No_BinaryChecksum")
    strSQL.AppendLine("         FROM    deleted")
    ' Unlike the insert trigger, there is no dedupe filter, so each deletion always queues an 'E'
    ' row.
    strSQL.AppendLine("         WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
    strSQL.AppendLine("         ")
    strSQL.AppendLine("         INSERT INTO LogSincronizacao (Id_Sincronizacao,Ds_Evento,Nm_Tabela,Ds_Chave,Hr_Sincronizacao,Nm_UsuarioDB,No_BinaryChecksum)")
    strSQL.AppendLine("         SELECT Distinct")
    strSQL.AppendLine("                (SELECT No_Sequencial FROM SequenciadorGeral WITH (UPDLOCK, HOLDLOCK) WHERE Nm_Atributo = 'Id_Sincronizacao') + Row_number() over(Order by " & DsCampoChavesDaTabela & ") As Id_Sincronizacao,")
    strSQL.AppendLine("                'E' As Ds_Evento, ")
    strSQL.AppendLine("                '" & NmTabela & "' As Nm_Tabela,")
    strSQL.AppendLine("                 " & DsCampoChavesParaGeracaoDsChaveDeTriggerDelete & " As Ds_Chave,")
    strSQL.AppendLine("                GETDATE() As Dt_ExclusaoRegistro,")
    strSQL.AppendLine("                System_User As Nm_UsuarioDB,")
    strSQL.AppendLine("                BINARY_CHECKSUM (*) As No_BinaryChecksum")
    strSQL.AppendLine("         FROM   deleted")
    strSQL.AppendLine("         WHERE  (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
    strSQL.AppendLine("         ")
    strSQL.AppendLine("         --Incrementa o campo Id_Sincronizacao na tabela SequenciadorGeral          ")
    ' As in the insert trigger, the sequencer advances after both inserts have read it, which
    ' keeps the ids of the two tables aligned.
    strSQL.AppendLine("         UPDATE SequenciadorGeral")
    strSQL.AppendLine("         SET    No_Sequencial = No_Sequencial + @QtLinhas")
    strSQL.AppendLine("         WHERE  Nm_Atributo = 'Id_Sincronizacao'")
    strSQL.AppendLine("                And  (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
    strSQL.AppendLine("         --Exclui registros antigos, que não são 'Exclusão' com a mesma chave")
    ' This DELETE has no login or flag condition, so pending non-'E' events for deleted keys are
    ' removed even when the sequencer update and the inserts above were skipped. It keeps only the
    ' 'E' entry pending for each key.
    strSQL.AppendLine("         DELETE Sincronizacao")
    strSQL.AppendLine("         FROM deleted")
    strSQL.AppendLine("         INNER JOIN Sincronizacao ON Sincronizacao.Nm_Tabela = '" & NmTabela & "'")
    ' The vbTab characters only indent the generated trigger text; the join condition is the key
    ' expression evaluated against deleted.
    strSQL.AppendLine("         " & vbTab & vbTab & vbTab & vbTab & "         AND Sincronizacao.Ds_Chave = " & DsCampoChavesParaGeracaoDsChaveDeTriggerDelete)
    strSQL.AppendLine("         WHERE  Sincronizacao.Ds_Evento <> 'E'")
    strSQL.AppendLine("      END")
    strSQL.AppendLine("   END")

    Return strSQL.ToString
  End Function

End Class
