' Builds the SQL text that moves the database structure to versions 1474 and 1477, and returns it
' as strings for a caller to run, since nothing here executes it. For version 1477, Parte1 adds
' the columns and Parte2 then fills No_SitTributaria, so Parte1 must run first, in an earlier
' batch, or the UPDATE fails on the missing column.
Partial Friend Class ParametroDALSQL

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1474Parte1SQL() As String

        Dim _comandoSQL As New System.Text.StringBuilder

        ' No existence check guards this CREATE VIEW, so running it again when vCliente already
        ' exists fails, and SQL Server requires it to start its own batch.
        _comandoSQL.AppendLine("CREATE View vCliente As")
        _comandoSQL.AppendLine("SELECT UsuarioCliente.Cd_PessoaUsuaria As [Cod Empresa],")
        _comandoSQL.AppendLine("       UsuarioCliente.Ds_Email As Email,")
        _comandoSQL.AppendLine("       UsuarioCliente.Cd_Cliente As [Cod Cliente], ")
        _comandoSQL.AppendLine("       Pessoa.Nm_Pessoa As Cliente,")
        _comandoSQL.AppendLine(vbTab & "   Cliente.No_RestricaoDeVenda As [Cod Rest Venda]")
        _comandoSQL.AppendLine("FROM   UsuarioCliente")
        ' Matching on both Cd_PessoaUsuaria and Cd_Cliente ties each user row to that company's
        ' client, and inner joins drop users without a Cliente or Pessoa row.
        _comandoSQL.AppendLine("       INNER JOIN Cliente ON Cliente.Cd_PessoaUsuaria = UsuarioCliente.Cd_PessoaUsuaria")
        _comandoSQL.AppendLine(vbTab & "              And Cliente.Cd_Cliente = UsuarioCliente.Cd_Cliente")
        _comandoSQL.AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = UsuarioCliente.Cd_Cliente")

        Return _comandoSQL.ToString

    End Function

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1477Parte1SQL() As String

        Dim _comandoSQL As New System.Text.StringBuilder

        ' A single-statement IF with no BEGIN/END governs only the next ALTER, so a re-run skips
        ' columns that already exist.
        _comandoSQL.AppendLine("IF NOT EXISTS(SELECT *")
        _comandoSQL.AppendLine("              FROM INFORMATION_SCHEMA.COLUMNS")
        _comandoSQL.AppendLine(vbTab & vbTab & vbTab & "  WHERE TABLE_NAME = 'TransacaoTEF'")
        _comandoSQL.AppendLine(vbTab & vbTab & vbTab & "  And COLUMN_NAME = 'Ic_PreRecebimento')")
        _comandoSQL.AppendLine("ALTER Table TransacaoTEF")
        _comandoSQL.AppendLine("ADD Ic_PreRecebimento bit NULL ")
        _comandoSQL.AppendLine("")
        _comandoSQL.AppendLine("IF NOT EXISTS(SELECT *")
        _comandoSQL.AppendLine("              FROM INFORMATION_SCHEMA.COLUMNS")
        _comandoSQL.AppendLine(vbTab & vbTab & vbTab & "  WHERE TABLE_NAME = 'NaturezaProduto'")
        _comandoSQL.AppendLine(vbTab & vbTab & vbTab & "  And COLUMN_NAME = 'No_SitTributaria')")
        _comandoSQL.AppendLine("ALTER Table NaturezaProduto")
        _comandoSQL.AppendLine("ADD No_SitTributaria varchar(4) NULL")
        _comandoSQL.AppendLine("")

        Return _comandoSQL.ToString

    End Function

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1477Parte2SQL() As String

        Dim _comandoSQL As New System.Text.StringBuilder

        _comandoSQL.AppendLine("UPDATE NaturezaProduto")
        ' Rows with any other Cd_CFOPVendaEstadual keep No_SitTributaria NULL.
        _comandoSQL.AppendLine("SET    No_SitTributaria = '000'")
        _comandoSQL.AppendLine("WHERE  Cd_CFOPVendaEstadual = '5102'")
        _comandoSQL.AppendLine("")
        _comandoSQL.AppendLine("UPDATE NaturezaProduto")
        _comandoSQL.AppendLine("SET    No_SitTributaria = '060'")
        _comandoSQL.AppendLine("WHERE  Cd_CFOPVendaEstadual IN ('5405','5656')")
        _comandoSQL.AppendLine("")
        ' With no WHERE clause, every Parametro row gets 1477.
        _comandoSQL.AppendLine("UpDate Parametro")
        _comandoSQL.AppendLine("Set    No_VersaoMinimaPermitidaRetGerencial = 1477")
        _comandoSQL.AppendLine("")

        Return _comandoSQL.ToString

    End Function

End Class
