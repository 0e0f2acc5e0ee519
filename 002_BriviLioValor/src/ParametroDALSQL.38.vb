' Builds SQL Server scripts as plain text that extend the database schema for given application
' versions by adding nullable columns to the Usuario and NotaEntrada tables. Each shared function
' fills its own StringBuilder and returns the text without running it, so the caller decides when
' the script runs and in what order the version parts run. Every ALTER follows an
' INFORMATION_SCHEMA.COLUMNS existence check. Because of that check, each script can run again on
' a database that already has the columns, and no duplicate-column error is raised. The functions
' share no state.
Partial Friend Class ParametroDALSQL

    ''' <summary>
    ''' Returns one script that adds a long run of varchar(1) flag columns to Usuario, one guarded
    ''' statement per column. Each call to AppendLine joins two string pieces into a single IF NOT
    ''' EXISTS ... ALTER TABLE statement, and each statement ends with a line break.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte4SQL() As String
        ' The builder is local to this call, so each call starts from empty text and returns a
        ' fresh, independent string.
        Dim comando As New System.Text.StringBuilder
        ' The condition and the ALTER are joined with no space between them. T-SQL still reads
        ' them as two clauses, because the closing parenthesis ends the condition, and the IF
        ' governs only the single ALTER right after it. For example, if Ic_Abastecimento_C already
        ' exists, EXISTS is true, this ALTER is skipped and execution goes on to the next
        ' statement.
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Abastecimento_C')" &
            "ALTER TABLE Usuario ADD Ic_Abastecimento_C varchar(1) NULL")
        ' Each guard works on its own. On a database where only some of these columns exist, only
        ' the missing ones are added, so the order of the statements does not change the final
        ' schema.
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Adquirente_A')" &
            "ALTER TABLE Usuario ADD Ic_Adquirente_A varchar(1) NULL")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Adquirente_C')" &
            "ALTER TABLE Usuario ADD Ic_Adquirente_C varchar(1) NULL")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Adquirente_E')" &
            "ALTER TABLE Usuario ADD Ic_Adquirente_E varchar(1) NULL")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Adquirente_I')" &
            "ALTER TABLE Usuario ADD Ic_Adquirente_I varchar(1) NULL")
        ' The column is added as NULL with no default, so rows already in Usuario get NULL in the
        ' new column and the ALTER needs no value for them.
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_ChequeTroco_A')" &
            "ALTER TABLE Usuario ADD Ic_ChequeTroco_A varchar(1) NULL")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_ChequeTroco_C')" &
            "ALTER TABLE Usuario ADD Ic_ChequeTroco_C varchar(1) NULL")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_ChequeTroco_E')" &
            "ALTER TABLE Usuario ADD Ic_ChequeTroco_E varchar(1) NULL")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_ChequeTroco_I')" &
            "ALTER TABLE Usuario ADD Ic_ChequeTroco_I varchar(1) NULL")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_ConciliacaoCartao_A')" &
            "ALTER TABLE Usuario ADD Ic_ConciliacaoCartao_A varchar(1) NULL")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_ConciliacaoCartao_C')" &
            "ALTER TABLE Usuario ADD Ic_ConciliacaoCartao_C varchar(1) NULL")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Ctrc_A')" &
            "ALTER TABLE Usuario ADD Ic_Ctrc_A varchar(1) NULL")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Ctrc_C')" &
            "ALTER TABLE Usuario ADD Ic_Ctrc_C varchar(1) NULL")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Ctrc_E')" &
            "ALTER TABLE Usuario ADD Ic_Ctrc_E varchar(1) NULL")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Ctrc_I')" &
            "ALTER TABLE Usuario ADD Ic_Ctrc_I varchar(1) NULL")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Deposito_A')" &
            "ALTER TABLE Usuario ADD Ic_Deposito_A varchar(1) NULL")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Deposito_C')" &
            "ALTER TABLE Usuario ADD Ic_Deposito_C varchar(1) NULL")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Deposito_E')" &
            "ALTER TABLE Usuario ADD Ic_Deposito_E varchar(1) NULL")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Deposito_I')" &
            "ALTER TABLE Usuario ADD Ic_Deposito_I varchar(1) NULL")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Estoque_C')" &
            "ALTER TABLE Usuario ADD Ic_Estoque_C varchar(1) NULL")
        ' From here the ALTER text starts with a space, and some column names are followed by two
        ' spaces. The parser treats all of this as whitespace, so these statements behave exactly
        ' like the ones above.
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_EventoFolhaPagamento_A')" &
            " ALTER TABLE Usuario ADD Ic_EventoFolhaPagamento_A  varchar(1) NULL")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_EventoFolhaPagamento_C')" &
            " ALTER TABLE Usuario ADD Ic_EventoFolhaPagamento_C  varchar(1) NULL")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_EventoFolhaPagamento_E')" &
            " ALTER TABLE Usuario ADD Ic_EventoFolhaPagamento_E varchar(1) NULL")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_EventoFolhaPagamento_I')" &
            " ALTER TABLE Usuario ADD Ic_EventoFolhaPagamento_I  varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_ExportacaoArquivoFiscal')" &
            " ALTER TABLE Usuario ADD Ic_ExportacaoArquivoFiscal varchar(1) NULL")
        ' The name in this check ends with a space ('Ic_FolhaPagamento_A '). SQL Server ignores
        ' trailing spaces when it compares strings with =, so the check still matches the column
        ' Ic_FolhaPagamento_A and the guard works as in the other statements.
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_FolhaPagamento_A ')" &
            "ALTER TABLE Usuario ADD Ic_FolhaPagamento_A  varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_FolhaPagamento_C ')" &
            "ALTER TABLE Usuario ADD Ic_FolhaPagamento_C  varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_FolhaPagamento_E')" &
            "ALTER TABLE Usuario ADD Ic_FolhaPagamento_E varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_FolhaPagamento_I ')" &
            "ALTER TABLE Usuario ADD Ic_FolhaPagamento_I  varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_GradeComissao_A ')" &
            "ALTER TABLE Usuario ADD Ic_GradeComissao_A  varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_GradeComissao_C')" &
            "ALTER TABLE Usuario ADD Ic_GradeComissao_C varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Haver_C')" &
            "ALTER TABLE Usuario ADD Ic_Haver_C varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Inadimplencia_C')" &
            "ALTER TABLE Usuario ADD Ic_Inadimplencia_C varchar(1) NULL ")
        ' Columns with no suffix, such as this one and Ic_ExportacaoArquivoFiscal above, use the
        ' same guard and the same varchar(1) NULL type as the suffixed ones.
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_InformacoesGerenciaisEResultado')" &
            "ALTER TABLE Usuario ADD Ic_InformacoesGerenciaisEResultado varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_LancamentoPontoProgramaFidelidade_A')" &
            "ALTER TABLE Usuario ADD Ic_LancamentoPontoProgramaFidelidade_A varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_LancamentoPontoProgramaFidelidade_C')" &
            "ALTER TABLE Usuario ADD Ic_LancamentoPontoProgramaFidelidade_C varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_LancamentoPontoProgramaFidelidade_E')" &
            "ALTER TABLE Usuario ADD Ic_LancamentoPontoProgramaFidelidade_E varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_LancamentoPontoProgramaFidelidade_I')" &
            "ALTER TABLE Usuario ADD Ic_LancamentoPontoProgramaFidelidade_I varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_MovimentoCombustivel_C')" &
            "ALTER TABLE Usuario ADD Ic_MovimentoCombustivel_C varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_NegociacaoPreco_A ')" &
            "ALTER TABLE Usuario ADD Ic_NegociacaoPreco_A  varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_NegociacaoPreco_C ')" &
            "ALTER TABLE Usuario ADD Ic_NegociacaoPreco_C  varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_NegociacaoPreco_E')" &
            "ALTER TABLE Usuario ADD Ic_NegociacaoPreco_E varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_NegociacaoPreco_I')" &
            "ALTER TABLE Usuario ADD Ic_NegociacaoPreco_I varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Pagamento_C')" &
            "ALTER TABLE Usuario ADD Ic_Pagamento_C varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Preco_C')" &
            "ALTER TABLE Usuario ADD Ic_Preco_C varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Recebimento_C')" &
            "ALTER TABLE Usuario ADD Ic_Recebimento_C varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Receita_A')" &
            "ALTER TABLE Usuario ADD Ic_Receita_A varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Receita_C')" &
            "ALTER TABLE Usuario ADD Ic_Receita_C varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Receita_E')" &
            "ALTER TABLE Usuario ADD Ic_Receita_E varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Receita_I')" &
            "ALTER TABLE Usuario ADD Ic_Receita_I varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_ResgateCheque_A')" &
            "ALTER TABLE Usuario ADD Ic_ResgateCheque_A varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_ResgateCheque_C')" &
            "ALTER TABLE Usuario ADD Ic_ResgateCheque_C varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_ResgateCheque_E')" &
            "ALTER TABLE Usuario ADD Ic_ResgateCheque_E varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_ResgateCheque_I')" &
            "ALTER TABLE Usuario ADD Ic_ResgateCheque_I varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Resultado_C')" &
            "ALTER TABLE Usuario ADD Ic_Resultado_C varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Saque_A')" &
            "ALTER TABLE Usuario ADD Ic_Saque_A varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Saque_C')" &
            "ALTER TABLE Usuario ADD Ic_Saque_C varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Saque_E')" &
            "ALTER TABLE Usuario ADD Ic_Saque_E varchar(1) NULL ")
        comando.AppendLine(
            "If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ic_Saque_I')" &
            "ALTER TABLE Usuario ADD Ic_Saque_I varchar(1) NULL ")
        ' This empty AppendLine adds a blank line after the last statement, so any text joined
        ' after this script starts on a fresh line and does not run into the final ALTER.
        comando.AppendLine("")
        ' The text has no GO separators, so it runs as one batch. It works as it stands because no
        ' statement reads a column added earlier in the text. A later statement that reads one of
        ' these new columns would need its own batch, because SQL Server compiles the whole batch
        ' before any of the columns exist.
        Return comando.ToString
    End Function
    ''' <summary>
    ''' Returns the script that adds Ds_MesAnoReferencia to NotaEntrada when the column is missing.
    ''' Here the condition, ALTER TABLE and ADD are on three separate lines. Line breaks are
    ''' whitespace to T-SQL, so the IF still covers the whole ALTER TABLE ... ADD statement.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1529Parte1SQL() As String
        Dim comando As New System.Text.StringBuilder
        comando.AppendLine(
            "If Not Exists(Select * From INFORMATION_SCHEMA.Columns Where TABLE_NAME = 'NotaEntrada' And COLUMN_NAME = 'Ds_MesAnoReferencia')")
        comando.AppendLine(
            "Alter table NotaEntrada")
        ' varchar(7) limits the stored value to seven characters. Because NULL is allowed,
        ' existing NotaEntrada rows get NULL and need no default.
        comando.AppendLine(
            "Add Ds_MesAnoReferencia Varchar(7) NULL")
        comando.AppendLine("")
        Return comando.ToString
    End Function
    ''' <summary>
    ''' Produces text identical to the version 1529 part 1 script. Whichever of the two runs second
    ''' finds Ds_MesAnoReferencia already there and does nothing. So a database that reaches this
    ''' version by either path ends up with the column added exactly once.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1532Parte1SQL() As String
        Dim comando As New System.Text.StringBuilder
        ' If a column with this name already exists with a different type or length, the guard
        ' still finds it and skips the ALTER. The script never changes the definition of an
        ' existing column.
        comando.AppendLine(
            "If Not Exists(Select * From INFORMATION_SCHEMA.Columns Where TABLE_NAME = 'NotaEntrada' And COLUMN_NAME = 'Ds_MesAnoReferencia')")
        comando.AppendLine(
            "Alter table NotaEntrada")
        comando.AppendLine(
            "Add Ds_MesAnoReferencia Varchar(7) NULL")
        comando.AppendLine("")
        ' Returns the built text for the caller to run. The result is never empty, because the
        ' builder always holds the three statement lines and the trailing blank line.
        Return comando.ToString
    End Function

End Class
