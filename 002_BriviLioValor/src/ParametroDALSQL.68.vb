' Builds T-SQL upgrade text for database version steps; each shared function returns one batch as
' a string and runs nothing itself. The 1645 Part 1 batch adds columns, a foreign key and a
' sequencer row, each guarded by an existence check so a rerun skips work already done. The 1645
' Part 2 batch fills the Computador column that Part 1 adds, so Part 1 must run first.
Partial Friend Class ParametroDALSQL

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1644Parte2SQL() As String

        Dim varSQL As New System.Text.StringBuilder
        ' There is no Where clause, so every Parametro row gets 1644.
        varSQL.AppendLine("UpDate Parametro")
        varSQL.AppendLine("Set    No_VersaoMinimaPermitidaRetGerencial = 1644")
        varSQL.AppendLine("")

        Return varSQL.ToString

    End Function
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1645Parte1SQL() As String

        Dim varSQL As New System.Text.StringBuilder

        ' The INFORMATION_SCHEMA check skips the Alter when the column already exists, so the
        ' batch does not fail on a duplicate column.
        varSQL.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'MedidorDeTanque' And COLUMN_NAME = 'No_PortaMedidor')")
        varSQL.AppendLine("Alter Table MedidorDeTanque")
        varSQL.AppendLine("Add No_PortaMedidor int NULL")
        varSQL.AppendLine("")

        varSQL.AppendLine("IF NOT EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE  TABLE_NAME = 'AdiantamentoCliente' AND COLUMN_NAME = 'No_Recebimento')")
        varSQL.AppendLine("ALTER TABLE AdiantamentoCliente")
        varSQL.AppendLine("ADD No_Recebimento int NULL")
        varSQL.AppendLine("")

        ' The key uses No_Recebimento, so this must follow the step that adds that column. The
        ' check looks up the constraint by name in sysconstraints.
        varSQL.AppendLine("IF NOT EXISTS (select 1 from sysconstraints where object_name(id) = 'AdiantamentoCliente' and object_name(constid) = 'R_1055')")
        varSQL.AppendLine("ALTER TABLE AdiantamentoCliente")
        varSQL.AppendLine("ADD CONSTRAINT R_1055 FOREIGN KEY (Cd_PessoaUsuaria,No_Recebimento) REFERENCES Recebimento(Cd_PessoaUsuaria,No_Recebimento)")
        varSQL.AppendLine("")

        varSQL.AppendLine("IF NOT EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE  TABLE_NAME = 'Usuario' AND COLUMN_NAME = 'Qt_MaximoDiasPermitidoGerarNfeDeNfce')")
        varSQL.AppendLine("ALTER TABLE Usuario")
        ' NOT NULL with Default 2 gives existing Usuario rows the value 2 when the column is
        ' added.
        varSQL.AppendLine("ADD Qt_MaximoDiasPermitidoGerarNfeDeNfce integer  NOT NULL Default 2")
        varSQL.AppendLine("")

        varSQL.AppendLine("If Not EXISTS(SELECT * FROM SequenciadorGeral  WHERE Nm_Atributo = 'Cd_CorrecaoCte')")
        ' The Insert has no column list, so the five values depend on SequenciadorGeral's column
        ' order.
        varSQL.AppendLine("Insert Into SequenciadorGeral Values ('Cd_CorrecaoCte',1,0,0,0)")
        varSQL.AppendLine("")

        varSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Computador' And COLUMN_NAME = 'Qt_SegundosEntrarOffLine')")
        varSQL.AppendLine("ALTER TABLE Computador")
        varSQL.AppendLine("ADD Qt_SegundosEntrarOffLine integer  NULL")
        varSQL.AppendLine("")

        ' This step has no existence check and runs every time the batch runs.
        varSQL.AppendLine("ALTER TABLE TipoNF")
        varSQL.AppendLine("ALTER COLUMN Ds_Serie Varchar(3)  NULL")
        varSQL.AppendLine("")

        Return varSQL.ToString

    End Function

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1645Parte2SQL() As String

        Dim varSQL As New System.Text.StringBuilder

        varSQL.AppendLine("UPDATE Computador")
        ' There is no Where clause, so every Computador row is set to 50, overwriting any value
        ' already there.
        varSQL.AppendLine("SET    Qt_SegundosEntrarOffLine = 50")
        varSQL.AppendLine("")

        Return varSQL.ToString

    End Function

End Class
