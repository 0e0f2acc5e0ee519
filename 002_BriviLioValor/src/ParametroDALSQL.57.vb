' Builds SQL Server upgrade scripts as plain text, one shared function per schema version step,
' and executes nothing itself. Each function fills its own StringBuilder and returns the joined
' lines, so no state is shared between calls. Most statements check INFORMATION_SCHEMA,
' sysconstraints or the target table first, so running a script again skips changes already
' applied. Within a script the order matters where a later statement depends on an earlier one,
' such as a foreign key that needs a column added just before it.
Imports System.Text

Partial Friend Class ParametroDALSQL

#Region "Atualizar estrutura do banco"

  ''' <summary>
  ''' Returns the version 1581 part 1 script. In T-SQL an IF with no BEGIN/END governs only the next
  ''' statement, so each ALTER TABLE and its ADD/DROP clause must stay one statement even though
  ''' they sit on separate lines.
  ''' </summary>
  Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1581Parte1SQL() As String
    Dim sql As New StringBuilder()

    ' The add-if-missing step is followed by an alter-if-present step on the same column. That
    ' second step then always finds Ds_XML, so the column ends as varbinary(max) NULL whether it
    ' was just added or already existed with another definition.
    sql.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS  WHERE TABLE_NAME = 'Cte' AND COLUMN_NAME = 'Ds_XML')")
    sql.AppendLine("Alter Table Cte")
    sql.AppendLine("Add Ds_XML varbinary(max) NULL")

    sql.AppendLine("")
    sql.AppendLine("If Exists(Select * From INFORMATION_SCHEMA.COLUMNS  WHERE TABLE_NAME = 'Cte' AND COLUMN_NAME = 'Ds_XML')")
    sql.AppendLine("Alter Table Cte")
    sql.AppendLine("Alter Column Ds_XML varbinary(max) NULL")

    sql.AppendLine("")
    ' Both columns are dropped only when present, so a second run does not fail on a missing
    ' column.
    sql.AppendLine("If ExISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS  WHERE TABLE_NAME = 'cte' AND COLUMN_NAME ='Ds_ApoliceSeguro')")
    sql.AppendLine("Alter Table cte")
    sql.AppendLine("Drop Column Ds_ApoliceSeguro")

    sql.AppendLine("")
    sql.AppendLine("If ExISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS  WHERE TABLE_NAME = 'cte' AND COLUMN_NAME ='Ds_AverbacaoSeguro')")
    sql.AppendLine("Alter Table cte")
    sql.AppendLine("Drop Column Ds_AverbacaoSeguro")

    sql.AppendLine("")
    ' This has no guard and runs on every execution. It comes before the inserts because the
    ' longest descriptions below, for 5359 and 6359, are roughly 146 characters, which fits within
    ' 160.
    sql.AppendLine("Alter Table CFOP")
    sql.AppendLine("Alter Column Ds_Cfop Varchar(160) NULL")

    sql.AppendLine("")
    ' NOT NULL with Default 0 lets the column be added to a table that already has rows; each
    ' existing row receives 0.
    sql.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Cte' And COLUMN_NAME = 'No_cCT')")
    sql.AppendLine("Alter Table Cte")
    sql.AppendLine("Add No_cCT Int Not NULL Default 0")

    sql.AppendLine("")
    ' Each code is inserted only when its row is absent, so codes that already exist are kept as
    ' they are. The VALUES list is positional with eight values, so it depends on CFOP having
    ' exactly that column count and order. 5358 is not among the codes.
    sql.AppendLine("IF NOT EXISTS(SELECT * FROM  CFOP WHERE Cd_Cfop = 5350)")
    sql.AppendLine("INSERT INTO CFOP VALUES(5350,'PRESTAÇÕES DE SERVIÇOS DE TRANSPORTE',NULL,NULL,NULL,NULL,NULL,NULL)")
    sql.AppendLine("IF NOT EXISTS(SELECT * FROM  CFOP WHERE Cd_Cfop = 5351)")
    sql.AppendLine("INSERT INTO CFOP VALUES(5351,'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE PARA EXECUÇÃO DE SERVIÇO DA MESMA NATUREZA',NULL,NULL,NULL,NULL,NULL,NULL)")
    sql.AppendLine("IF NOT EXISTS(SELECT * FROM  CFOP WHERE Cd_Cfop = 5352)")
    sql.AppendLine("INSERT INTO CFOP VALUES(5352,'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A ESTABELECIMENTO INDUSTRIAL',NULL,NULL,NULL,NULL,NULL,NULL)")
    sql.AppendLine("IF NOT EXISTS(SELECT * FROM  CFOP WHERE Cd_Cfop = 5353)")
    sql.AppendLine("INSERT INTO CFOP VALUES(5353,'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A ESTABELECIMENTO COMERCIAL',NULL,NULL,NULL,NULL,NULL,NULL)")
    sql.AppendLine("IF NOT EXISTS(SELECT * FROM  CFOP WHERE Cd_Cfop = 5354)")
    sql.AppendLine("INSERT INTO CFOP VALUES(5354,'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A ESTABELECIMENTO DE PRESTADOR DE SERVIÇO DE COMUNICAÇÃO',NULL,NULL,NULL,NULL,NULL,NULL)")
    sql.AppendLine("IF NOT EXISTS(SELECT * FROM  CFOP WHERE Cd_Cfop = 5355)")
    sql.AppendLine("INSERT INTO CFOP VALUES(5355,'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A ESTABELECIMENTO DE GERADORA OU DE DISTRIBUIDORA DE ENERGIA ELÉTRICA',NULL,NULL,NULL,NULL,NULL,NULL)")
    sql.AppendLine("IF NOT EXISTS(SELECT * FROM  CFOP WHERE Cd_Cfop = 5356)")
    sql.AppendLine("INSERT INTO CFOP VALUES(5356,'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A ESTABELECIMENTO DE PRODUTOR RURAL',NULL,NULL,NULL,NULL,NULL,NULL)")
    sql.AppendLine("IF NOT EXISTS(SELECT * FROM  CFOP WHERE Cd_Cfop = 5357)")
    sql.AppendLine("INSERT INTO CFOP VALUES(5357,'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A NÃO CONTRIBUINTE',NULL,NULL,NULL,NULL,NULL,NULL)")
    sql.AppendLine("IF NOT EXISTS(SELECT * FROM  CFOP WHERE Cd_Cfop = 5359)")
    sql.AppendLine("INSERT INTO CFOP VALUES(5359,'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A CONTRIBUINTE OU A NÃO CONTRIBUINTE QUANDO A MERCADORIA TRANSPORTADA ESTÁ DISPENSADA DE EMISSÃO DE NOTA FISCAL',NULL,NULL,NULL,NULL,NULL,NULL)")
    sql.AppendLine("IF NOT EXISTS(SELECT * FROM  CFOP WHERE Cd_Cfop = 5360)")
    sql.AppendLine("INSERT INTO CFOP VALUES(5360,'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A CONTRIBUINTE SUBSTITUTO EM RELAÇÃO AO SERVIÇO DE TRANSPORTE',NULL,NULL,NULL,NULL,NULL,NULL)")

    ' This repeats the same ten descriptions under the 63xx codes. Each code is checked on its
    ' own, so a database that has some of them gets only the missing ones.
    sql.AppendLine("IF NOT EXISTS(SELECT * FROM  CFOP WHERE Cd_Cfop = 6350)")
    sql.AppendLine("INSERT INTO CFOP Values(6350,'PRESTAÇÕES DE SERVIÇOS DE TRANSPORTE',NULL,NULL,NULL,NULL,NULL,NULL)")
    sql.AppendLine("IF NOT EXISTS(SELECT * FROM  CFOP WHERE Cd_Cfop = 6351)")
    sql.AppendLine("INSERT INTO CFOP Values(6351,'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE PARA EXECUÇÃO DE SERVIÇO DA MESMA NATUREZA',NULL,NULL,NULL,NULL,NULL,NULL)")
    sql.AppendLine("IF NOT EXISTS(SELECT * FROM  CFOP WHERE Cd_Cfop = 6352)")
    sql.AppendLine("INSERT INTO CFOP Values(6352,'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A ESTABELECIMENTO INDUSTRIAL',NULL,NULL,NULL,NULL,NULL,NULL)")
    sql.AppendLine("IF NOT EXISTS(SELECT * FROM  CFOP WHERE Cd_Cfop = 6353)")
    sql.AppendLine("INSERT INTO CFOP Values(6353,'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A ESTABELECIMENTO COMERCIAL',NULL,NULL,NULL,NULL,NULL,NULL)")
    sql.AppendLine("IF NOT EXISTS(SELECT * FROM  CFOP WHERE Cd_Cfop = 6354)")
    sql.AppendLine("INSERT INTO CFOP Values(6354,'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A ESTABELECIMENTO DE PRESTADOR DE SERVIÇO DE COMUNICAÇÃO',NULL,NULL,NULL,NULL,NULL,NULL)")
    sql.AppendLine("IF NOT EXISTS(SELECT * FROM  CFOP WHERE Cd_Cfop = 6355)")
    sql.AppendLine("INSERT INTO CFOP Values(6355,'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A ESTABELECIMENTO DE GERADORA OU DE DISTRIBUIDORA DE ENERGIA ELÉTRICA',NULL,NULL,NULL,NULL,NULL,NULL)")
    sql.AppendLine("IF NOT EXISTS(SELECT * FROM  CFOP WHERE Cd_Cfop = 6356)")
    sql.AppendLine("INSERT INTO CFOP Values(6356,'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A ESTABELECIMENTO DE PRODUTOR RURAL',NULL,NULL,NULL,NULL,NULL,NULL)")
    sql.AppendLine("IF NOT EXISTS(SELECT * FROM  CFOP WHERE Cd_Cfop = 6357)")
    sql.AppendLine("INSERT INTO CFOP Values(6357,'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A NÃO CONTRIBUINTE',NULL,NULL,NULL,NULL,NULL,NULL)")
    sql.AppendLine("IF NOT EXISTS(SELECT * FROM  CFOP WHERE Cd_Cfop = 6359)")
    sql.AppendLine("INSERT INTO CFOP Values(6359,'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A CONTRIBUINTE OU A NÃO CONTRIBUINTE QUANDO A MERCADORIA TRANSPORTADA ESTÁ DISPENSADA DE EMISSÃO DE NOTA FISCAL',NULL,NULL,NULL,NULL,NULL,NULL)")
    sql.AppendLine("IF NOT EXISTS(SELECT * FROM  CFOP WHERE Cd_Cfop = 6360)")
    sql.AppendLine("INSERT INTO CFOP Values(6360,'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A CONTRIBUINTE SUBSTITUTO EM RELAÇÃO AO SERVIÇO DE TRANSPORTE',NULL,NULL,NULL,NULL,NULL,NULL)")

    sql.AppendLine("")

    ' The trailing blank line keeps the last statement separated if this text is joined with
    ' another script.
    Return sql.ToString
  End Function

  ''' <summary>
  ''' Returns the version 1582 part 1 script, which adds columns, a foreign key and a sequencer row.
  ''' </summary>
  Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1582Parte1SQL() As String
    Dim sql As New StringBuilder()

    sql.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'MedidorDeTanque' And COLUMN_NAME = 'No_PortaMedidor')")
    sql.AppendLine("Alter Table MedidorDeTanque")
    sql.AppendLine("Add No_PortaMedidor int NULL")

    sql.AppendLine("")
    sql.AppendLine("IF NOT EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE  TABLE_NAME = 'AdiantamentoCliente' AND COLUMN_NAME = 'No_Recebimento')")
    sql.AppendLine("ALTER TABLE AdiantamentoCliente")
    sql.AppendLine("ADD No_Recebimento int NULL")

    sql.AppendLine("")
    ' The constraint is looked up by its name, R_1055, so a second run does not try to create it
    ' again. It must come after No_Recebimento is added, because the key references that column.
    ' SQL Server also requires Recebimento to have a primary or unique key on (Cd_PessoaUsuaria,
    ' No_Recebimento).
    sql.AppendLine("IF NOT EXISTS (select 1 from sysconstraints where object_name(id) = 'AdiantamentoCliente' and object_name(constid) = 'R_1055')")
    sql.AppendLine("ALTER TABLE AdiantamentoCliente")
    sql.AppendLine("ADD CONSTRAINT R_1055 FOREIGN KEY (Cd_PessoaUsuaria,No_Recebimento) REFERENCES Recebimento(Cd_PessoaUsuaria,No_Recebimento)")

    sql.AppendLine("")
    sql.AppendLine("IF NOT EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE  TABLE_NAME = 'Usuario' AND COLUMN_NAME = 'Qt_MaximoDiasPermitidoGerarNfeDeNfce')")
    sql.AppendLine("ALTER TABLE Usuario")
    ' Because of the default, every existing Usuario row starts with 2.
    sql.AppendLine("ADD Qt_MaximoDiasPermitidoGerarNfeDeNfce integer  NOT NULL Default 2")

    sql.AppendLine("")
    ' Seeds the sequencer entry once, by attribute name, using five positional values.
    sql.AppendLine("If Not EXISTS(SELECT * FROM SequenciadorGeral  WHERE Nm_Atributo = 'Cd_CorrecaoCte')")
    sql.AppendLine("Insert Into SequenciadorGeral Values ('Cd_CorrecaoCte',1,0,0,0)")
    sql.AppendLine("")

    Return sql.ToString
  End Function

  ''' <summary>
  ''' Returns the version 1588 part 1 script: it adds one tank-meter model and raises a version
  ''' threshold.
  ''' </summary>
  Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1588Parte1SQL() As String
    Dim sql As New StringBuilder()

    ' The guard matches on the description rather than the id, and the insert supplies id 2
    ' explicitly.
    sql.AppendLine("If Not exists(Select * From ModeloMedidorDeTanque Where  Ds_ModeloMedidorDeTanque = 'EZETEC')")
    sql.AppendLine("INSERT INTO ModeloMedidorDeTanque VALUES (2,'EZETEC',0,0,0)")

    sql.AppendLine("")
    ' With no WHERE clause, every Parametro row is set to 1588. Running it again writes the same
    ' value, so repeats leave the same result.
    sql.AppendLine("UpDate Parametro")
    sql.AppendLine("Set    No_VersaoMinimaPermitidaRetGerencial = 1588")
    sql.AppendLine("")

    Return sql.ToString
  End Function
#End Region

End Class
