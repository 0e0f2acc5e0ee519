' Builds, as plain text, the SQL statements run against the HistoricoPessoa table: row reads with
' lookup names joined in, an insert and an update bound to @-named parameters, a delete, and
' statements that stamp and later check integrity values. Every function is Shared and takes no
' arguments, and each starts its own StringBuilder, appends lines and returns the text, so no
' state is shared and calls can come in any order. No statement here carries a WHERE clause, so
' any restriction on rows has to be appended to the returned text before it runs. Two integrity
' values are kept: a per-row BINARY_CHECKSUM stored in No_CheckSumPAF, and the table's row count
' stored in CheckSumTabela, each checked later by subtraction.
Imports System.Text
Imports System.Data.SqlClient

Friend Class HistoricoPessoaDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim strSQL As New StringBuilder


        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Reads every column the insert writes, plus Ic_Sincronizado, then the neighbourhood, state
    ''' and city names for both the main address and the Cob address. The LEFT JOINs keep a history
    ''' row even when a code has no match, and the joined name then comes back NULL. Bairro, UF and
    ''' Cidade are each joined twice under different aliases because the main and Cob codes can
    ''' point at different rows.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       HistoricoPessoa.Cd_Bairro,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_BairroCob,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_CgcCpf,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_Cidade,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_CidadeCob,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_Ep,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_EpCob,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_IEstRg,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_IMunicipal,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_Pessoa,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_Telefone,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_TipoLogradouro,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_UF,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_UfCob,")
        strSQL.AppendLine("       HistoricoPessoa.Ds_Complemento,")
        strSQL.AppendLine("       HistoricoPessoa.Ds_ComplementoCob,")
        strSQL.AppendLine("       HistoricoPessoa.Dt_Alteracao,")
        strSQL.AppendLine("       HistoricoPessoa.Dt_FundNasc,")
        strSQL.AppendLine("       HistoricoPessoa.Dt_Inclusao,")
        strSQL.AppendLine("       HistoricoPessoa.Fl_IssRetido,")
        strSQL.AppendLine("       HistoricoPessoa.Nm_Fantasia,")
        strSQL.AppendLine("       HistoricoPessoa.Nm_Filiacao,")
        strSQL.AppendLine("       HistoricoPessoa.Nm_Logradouro,")
        strSQL.AppendLine("       HistoricoPessoa.Nm_Pessoa,")
        strSQL.AppendLine("       HistoricoPessoa.No_Imovel,")
        strSQL.AppendLine("       HistoricoPessoa.No_ImovelCob,")
        strSQL.AppendLine("       HistoricoPessoa.No_TipoPessoa,")
        strSQL.AppendLine("       HistoricoPessoa.Ic_Sincronizado,")
        ' The second copy of each name gets its own alias (Nm_BairroCob, Ds_SiglaUFCod,
        ' Nm_CidadeCob), because two result columns with the same name could not be told apart
        ' when read by name.
        strSQL.AppendLine("       Bairro.Nm_Bairro, BairroCob.Nm_Bairro As Nm_BairroCob, UF.Ds_SiglaUF, UfCob.Ds_SiglaUF As Ds_SiglaUFCod, Cidade.Nm_Cidade, CidadeCob.Nm_Cidade As Nm_CidadeCob,")
        ' BINARY_CHECKSUM(*) covers the columns of every table in the FROM clause, joined ones
        ' included, not only the columns listed above. Renaming a Bairro or Cidade therefore
        ' changes this value even when the history row itself is untouched. Columns of
        ' noncomparable types such as text, ntext, image and xml are left out of the calculation.
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   HistoricoPessoa")
        ' No listed column comes from Pessoa or Logradouro, but their columns still feed
        ' BINARY_CHECKSUM(*). If either join key matched more than one row, the history row would
        ' come back once per match.
        strSQL.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = HistoricoPessoa.Cd_Pessoa")
        strSQL.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = HistoricoPessoa.Cd_Bairro")
        strSQL.AppendLine("       LEFT JOIN Bairro As BairroCob On BairroCob.Cd_Bairro = HistoricoPessoa.Cd_BairroCob")
        strSQL.AppendLine("       LEFT JOIN Logradouro On Logradouro.Cd_Logradouro = HistoricoPessoa.Cd_Logradouro")
        strSQL.AppendLine("       LEFT JOIN UF On UF.Cd_UF = HistoricoPessoa.Cd_UF")
        strSQL.AppendLine("       LEFT JOIN UF As UfCob On UfCob.Cd_UF = HistoricoPessoa.Cd_UfCob")
        strSQL.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = HistoricoPessoa.Cd_Cidade")
        strSQL.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = HistoricoPessoa.Cd_CidadeCob")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Returns text identical to _consultarSQLSelect, column for column and join for join. The two
    ''' are built separately, so an edit to one does not reach the other.
    ''' </summary>
    Friend Shared Function _obterSQLSelect() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       HistoricoPessoa.Cd_Bairro,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_BairroCob,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_CgcCpf,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_Cidade,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_CidadeCob,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_Ep,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_EpCob,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_IEstRg,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_IMunicipal,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_Pessoa,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_Telefone,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_TipoLogradouro,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_UF,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_UfCob,")
        strSQL.AppendLine("       HistoricoPessoa.Ds_Complemento,")
        strSQL.AppendLine("       HistoricoPessoa.Ds_ComplementoCob,")
        strSQL.AppendLine("       HistoricoPessoa.Dt_Alteracao,")
        strSQL.AppendLine("       HistoricoPessoa.Dt_FundNasc,")
        strSQL.AppendLine("       HistoricoPessoa.Dt_Inclusao,")
        strSQL.AppendLine("       HistoricoPessoa.Fl_IssRetido,")
        strSQL.AppendLine("       HistoricoPessoa.Nm_Fantasia,")
        strSQL.AppendLine("       HistoricoPessoa.Nm_Filiacao,")
        strSQL.AppendLine("       HistoricoPessoa.Nm_Logradouro,")
        strSQL.AppendLine("       HistoricoPessoa.Nm_Pessoa,")
        strSQL.AppendLine("       HistoricoPessoa.No_Imovel,")
        strSQL.AppendLine("       HistoricoPessoa.No_ImovelCob,")
        strSQL.AppendLine("       HistoricoPessoa.No_TipoPessoa,")
        strSQL.AppendLine("       HistoricoPessoa.Ic_Sincronizado,")
        strSQL.AppendLine("       Bairro.Nm_Bairro, BairroCob.Nm_Bairro As Nm_BairroCob, UF.Ds_SiglaUF, UfCob.Ds_SiglaUF As Ds_SiglaUFCod, Cidade.Nm_Cidade, CidadeCob.Nm_Cidade As Nm_CidadeCob,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   HistoricoPessoa")
        strSQL.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = HistoricoPessoa.Cd_Pessoa")
        strSQL.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = HistoricoPessoa.Cd_Bairro")
        strSQL.AppendLine("       LEFT JOIN Bairro As BairroCob On BairroCob.Cd_Bairro = HistoricoPessoa.Cd_BairroCob")
        strSQL.AppendLine("       LEFT JOIN Logradouro On Logradouro.Cd_Logradouro = HistoricoPessoa.Cd_Logradouro")
        strSQL.AppendLine("       LEFT JOIN UF On UF.Cd_UF = HistoricoPessoa.Cd_UF")
        strSQL.AppendLine("       LEFT JOIN UF As UfCob On UfCob.Cd_UF = HistoricoPessoa.Cd_UfCob")
        strSQL.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = HistoricoPessoa.Cd_Cidade")
        strSQL.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = HistoricoPessoa.Cd_CidadeCob")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Reads the history columns alone, with no joins and no checksum, and leaves out
    ''' Ic_Sincronizado. Nm_Pessoa comes first here rather than near the end, so code that reads
    ''' this result by ordinal position cannot reuse the other SELECTs' indexes; reading by name is
    ''' unaffected.
    ''' </summary>
    Friend Shared Function _existeSQLSelect() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       HistoricoPessoa.Nm_Pessoa,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_Bairro,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_BairroCob,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_CgcCpf,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_Cidade,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_CidadeCob,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_Ep,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_EpCob,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_IEstRg,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_IMunicipal,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_Pessoa,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_Telefone,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_TipoLogradouro,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_UF,")
        strSQL.AppendLine("       HistoricoPessoa.Cd_UfCob,")
        strSQL.AppendLine("       HistoricoPessoa.Ds_Complemento,")
        strSQL.AppendLine("       HistoricoPessoa.Ds_ComplementoCob,")
        strSQL.AppendLine("       HistoricoPessoa.Dt_Alteracao,")
        strSQL.AppendLine("       HistoricoPessoa.Dt_FundNasc,")
        strSQL.AppendLine("       HistoricoPessoa.Dt_Inclusao,")
        strSQL.AppendLine("       HistoricoPessoa.Fl_IssRetido,")
        strSQL.AppendLine("       HistoricoPessoa.Nm_Fantasia,")
        strSQL.AppendLine("       HistoricoPessoa.Nm_Filiacao,")
        strSQL.AppendLine("       HistoricoPessoa.Nm_Logradouro,")
        strSQL.AppendLine("       HistoricoPessoa.No_Imovel,")
        strSQL.AppendLine("       HistoricoPessoa.No_ImovelCob,")
        strSQL.AppendLine("       HistoricoPessoa.No_TipoPessoa")
        strSQL.AppendLine("FROM   HistoricoPessoa")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Returns only the checksum, over the same FROM clause and joins as _consultarSQLSelect.
    ''' BINARY_CHECKSUM(*) depends on the FROM clause and not on the select list, so a given row
    ''' yields the same No_CheckSum here as in the fuller query once the same filter is appended to
    ''' both.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   HistoricoPessoa")
        strSQL.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = HistoricoPessoa.Cd_Pessoa")
        strSQL.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = HistoricoPessoa.Cd_Bairro")
        strSQL.AppendLine("       LEFT JOIN Bairro As BairroCob On BairroCob.Cd_Bairro = HistoricoPessoa.Cd_BairroCob")
        strSQL.AppendLine("       LEFT JOIN Logradouro On Logradouro.Cd_Logradouro = HistoricoPessoa.Cd_Logradouro")
        strSQL.AppendLine("       LEFT JOIN UF On UF.Cd_UF = HistoricoPessoa.Cd_UF")
        strSQL.AppendLine("       LEFT JOIN UF As UfCob On UfCob.Cd_UF = HistoricoPessoa.Cd_UfCob")
        strSQL.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = HistoricoPessoa.Cd_Cidade")
        strSQL.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = HistoricoPessoa.Cd_CidadeCob")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Writes 27 columns, each bound to a parameter of the same name with @ in front. A caller must
    ''' add all 27 parameters, using DBNull where a column should be NULL, because SqlClient treats
    ''' a parameter left at Nothing as not supplied and the command fails. Ic_Sincronizado,
    ''' No_CheckSumPAF and Cd_TipoLogradouroCob are not in the list, so a new row takes whatever the
    ''' table gives them. Each insert also raises Count(*), so the stored table count is off by one
    ''' until it is stored again.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("INSERT INTO HistoricoPessoa")
        strSQL.AppendLine("           (Cd_Bairro")
        strSQL.AppendLine("           ,Cd_BairroCob")
        strSQL.AppendLine("           ,Cd_CgcCpf")
        strSQL.AppendLine("           ,Cd_Cidade")
        strSQL.AppendLine("           ,Cd_CidadeCob")
        strSQL.AppendLine("           ,Cd_Ep")
        strSQL.AppendLine("           ,Cd_EpCob")
        strSQL.AppendLine("           ,Cd_IEstRg")
        strSQL.AppendLine("           ,Cd_IMunicipal")
        strSQL.AppendLine("           ,Cd_Pessoa")
        strSQL.AppendLine("           ,Cd_Telefone")
        strSQL.AppendLine("           ,Cd_TipoLogradouro")
        strSQL.AppendLine("           ,Cd_UF")
        strSQL.AppendLine("           ,Cd_UfCob")
        strSQL.AppendLine("           ,Ds_Complemento")
        strSQL.AppendLine("           ,Ds_ComplementoCob")
        strSQL.AppendLine("           ,Dt_Alteracao")
        strSQL.AppendLine("           ,Dt_FundNasc")
        strSQL.AppendLine("           ,Dt_Inclusao")
        strSQL.AppendLine("           ,Fl_IssRetido")
        strSQL.AppendLine("           ,Nm_Fantasia")
        strSQL.AppendLine("           ,Nm_Filiacao")
        strSQL.AppendLine("           ,Nm_Logradouro")
        strSQL.AppendLine("           ,Nm_Pessoa")
        strSQL.AppendLine("           ,No_Imovel")
        strSQL.AppendLine("           ,No_ImovelCob")
        strSQL.AppendLine("           ,No_TipoPessoa)")
        strSQL.AppendLine("VALUES")
        ' The values must stay in the same order as the column list above, because SQL pairs them
        ' by position and not by name.
        strSQL.AppendLine("           (@Cd_Bairro")
        strSQL.AppendLine("           ,@Cd_BairroCob")
        strSQL.AppendLine("           ,@Cd_CgcCpf")
        strSQL.AppendLine("           ,@Cd_Cidade")
        strSQL.AppendLine("           ,@Cd_CidadeCob")
        strSQL.AppendLine("           ,@Cd_Ep")
        strSQL.AppendLine("           ,@Cd_EpCob")
        strSQL.AppendLine("           ,@Cd_IEstRg")
        strSQL.AppendLine("           ,@Cd_IMunicipal")
        strSQL.AppendLine("           ,@Cd_Pessoa")
        strSQL.AppendLine("           ,@Cd_Telefone")
        strSQL.AppendLine("           ,@Cd_TipoLogradouro")
        strSQL.AppendLine("           ,@Cd_UF")
        strSQL.AppendLine("           ,@Cd_UfCob")
        strSQL.AppendLine("           ,@Ds_Complemento")
        strSQL.AppendLine("           ,@Ds_ComplementoCob")
        strSQL.AppendLine("           ,@Dt_Alteracao")
        strSQL.AppendLine("           ,@Dt_FundNasc")
        strSQL.AppendLine("           ,@Dt_Inclusao")
        strSQL.AppendLine("           ,@Fl_IssRetido")
        strSQL.AppendLine("           ,@Nm_Fantasia")
        strSQL.AppendLine("           ,@Nm_Filiacao")
        strSQL.AppendLine("           ,@Nm_Logradouro")
        strSQL.AppendLine("           ,@Nm_Pessoa")
        strSQL.AppendLine("           ,@No_Imovel")
        strSQL.AppendLine("           ,@No_ImovelCob")
        strSQL.AppendLine("           ,@No_TipoPessoa)")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Sets the same 27 columns as the insert, Cd_Pessoa and Dt_Inclusao included, so a caller must
    ''' supply even the values it does not mean to change. The text stops after the SET list, and
    ''' without an appended WHERE clause it updates every row of HistoricoPessoa. No_CheckSumPAF is
    ''' not touched, so a row changed here fails the record check until
    ''' _selectUpDateCheckSumDeRegistroPAFSQL is run for it.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("Update HistoricoPessoa")
        strSQL.AppendLine("SET    Cd_Bairro = @Cd_Bairro")
        strSQL.AppendLine("      ,Cd_BairroCob = @Cd_BairroCob")
        strSQL.AppendLine("      ,Cd_CgcCpf = @Cd_CgcCpf")
        strSQL.AppendLine("      ,Cd_Cidade = @Cd_Cidade")
        strSQL.AppendLine("      ,Cd_CidadeCob = @Cd_CidadeCob")
        strSQL.AppendLine("      ,Cd_Ep = @Cd_Ep")
        strSQL.AppendLine("      ,Cd_EpCob = @Cd_EpCob")
        strSQL.AppendLine("      ,Cd_IEstRg = @Cd_IEstRg")
        strSQL.AppendLine("      ,Cd_IMunicipal = @Cd_IMunicipal")
        strSQL.AppendLine("      ,Cd_Pessoa = @Cd_Pessoa")
        strSQL.AppendLine("      ,Cd_Telefone = @Cd_Telefone")
        strSQL.AppendLine("      ,Cd_TipoLogradouro = @Cd_TipoLogradouro")
        strSQL.AppendLine("      ,Cd_UF = @Cd_UF")
        strSQL.AppendLine("      ,Cd_UfCob = @Cd_UfCob")
        strSQL.AppendLine("      ,Ds_Complemento = @Ds_Complemento")
        strSQL.AppendLine("      ,Ds_ComplementoCob = @Ds_ComplementoCob")
        strSQL.AppendLine("      ,Dt_Alteracao = @Dt_Alteracao")
        strSQL.AppendLine("      ,Dt_FundNasc = @Dt_FundNasc")
        strSQL.AppendLine("      ,Dt_Inclusao = @Dt_Inclusao")
        strSQL.AppendLine("      ,Fl_IssRetido = @Fl_IssRetido")
        strSQL.AppendLine("      ,Nm_Fantasia = @Nm_Fantasia")
        strSQL.AppendLine("      ,Nm_Filiacao = @Nm_Filiacao")
        strSQL.AppendLine("      ,Nm_Logradouro = @Nm_Logradouro")
        strSQL.AppendLine("      ,Nm_Pessoa = @Nm_Pessoa")
        strSQL.AppendLine("      ,No_Imovel = @No_Imovel")
        strSQL.AppendLine("      ,No_ImovelCob = @No_ImovelCob")
        strSQL.AppendLine("      ,No_TipoPessoa = @No_TipoPessoa")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Has no WHERE clause of its own either. Removing rows lowers Count(*), so the count stored in
    ''' CheckSumTabela stops matching until _selectUpDateCheckSumDeTabelaPAFSQL runs again.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("DELETE ")
        strSQL.AppendLine("FROM   HistoricoPessoa")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' BINARY_CHECKSUM depends on both the values and the order of its arguments. This list must
    ''' match _selectValidarCheckSumDeRegistroPAFSQL exactly in content and order, or every row
    ''' fails validation. Nm_Logradouro is in the list, so editing it makes validation report a difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("Update HistoricoPessoa")
        ' The list has 28 columns, starting at Cd_Bairro. It includes Cd_TipoLogradouroCob, which
        ' the INSERT and UPDATE here never set, and leaves out Ic_Sincronizado, so a change to
        ' Ic_Sincronizado alone keeps the stored value valid. As returned, with no WHERE clause,
        ' it stamps every row.
        strSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_Bairro")
        strSQL.AppendLine("      ,Nm_Logradouro")
        strSQL.AppendLine("      ,Cd_BairroCob")
        strSQL.AppendLine("      ,Cd_CgcCpf")
        strSQL.AppendLine("      ,Cd_Cidade")
        strSQL.AppendLine("      ,Cd_CidadeCob")
        strSQL.AppendLine("      ,Cd_Ep")
        strSQL.AppendLine("      ,Cd_EpCob")
        strSQL.AppendLine("      ,Cd_IEstRg")
        strSQL.AppendLine("      ,Cd_IMunicipal")
        strSQL.AppendLine("      ,Cd_TipoLogradouro")
        strSQL.AppendLine("      ,Cd_TipoLogradouroCob")
        strSQL.AppendLine("      ,Cd_Pessoa")
        strSQL.AppendLine("      ,Cd_Telefone")
        strSQL.AppendLine("      ,Cd_UF")
        strSQL.AppendLine("      ,Cd_UfCob")
        strSQL.AppendLine("      ,Ds_Complemento")
        strSQL.AppendLine("      ,Ds_ComplementoCob")
        strSQL.AppendLine("      ,Dt_Alteracao")
        strSQL.AppendLine("      ,Dt_FundNasc")
        strSQL.AppendLine("      ,Dt_Inclusao")
        strSQL.AppendLine("      ,Fl_IssRetido")
        strSQL.AppendLine("      ,Nm_Fantasia")
        strSQL.AppendLine("      ,Nm_Filiacao")
        strSQL.AppendLine("      ,Nm_Pessoa")
        strSQL.AppendLine("      ,No_Imovel")
        strSQL.AppendLine("      ,No_ImovelCob")
        strSQL.AppendLine("      ,No_TipoPessoa")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Stores the table's current row count, not a hash, in the CheckSumTabela row named
    ''' 'HistoricoPessoa'. It only updates, so if no such row exists nothing is written and no error
    ''' is raised. For example, after 3 inserts into a 100-row table, running this stores 103.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("UPDATE CheckSumTabela")
        strSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM HistoricoPessoa)")
        strSQL.AppendLine("WHERE  Nm_Tabela = 'HistoricoPessoa'")
        Return strSQL.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim strSQL As New StringBuilder

        ' Subtracts the stored count from the live Count(*) to give Qt_DiferencaCheckSum. The
        ' result is 0 when they agree, positive when rows were added since the last store, and
        ' negative when rows were removed; 103 rows now against 100 stored gives 3. If no
        ' CheckSumTabela row matches, the subquery yields NULL and so does the result, and more
        ' than one matching row makes the subquery raise an error.
        strSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        strSQL.AppendLine("                             FROM   CheckSumTabela")
        strSQL.AppendLine("                            WHERE  Nm_Tabela = 'HistoricoPessoa') As Qt_DiferencaCheckSum")
        strSQL.AppendLine("FROM   HistoricoPessoa")

        Return strSQL.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim strSQL As New StringBuilder

        ' Recomputes the checksum over the same list and subtracts it from the stored value, so 0
        ' means the listed columns are unchanged since the stamp; for example, stored 4812 and
        ' recomputed 4812 give 0, and any other difference means a change. If No_ChecksumPAF is
        ' NULL, the result is NULL rather than a number. Being a checksum, two different sets of
        ' values can produce the same number and go unnoticed.
        strSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_Bairro")
        ' As returned, with no WHERE clause, this yields one difference per row of the table.
        strSQL.AppendLine("      ,Nm_Logradouro")
        strSQL.AppendLine("      ,Cd_BairroCob")
        strSQL.AppendLine("      ,Cd_CgcCpf")
        strSQL.AppendLine("      ,Cd_Cidade")
        strSQL.AppendLine("      ,Cd_CidadeCob")
        strSQL.AppendLine("      ,Cd_Ep")
        strSQL.AppendLine("      ,Cd_EpCob")
        strSQL.AppendLine("      ,Cd_IEstRg")
        strSQL.AppendLine("      ,Cd_IMunicipal")
        strSQL.AppendLine("      ,Cd_TipoLogradouro")
        strSQL.AppendLine("      ,Cd_TipoLogradouroCob")
        strSQL.AppendLine("      ,Cd_Pessoa")
        strSQL.AppendLine("      ,Cd_Telefone")
        strSQL.AppendLine("      ,Cd_UF")
        strSQL.AppendLine("      ,Cd_UfCob")
        strSQL.AppendLine("      ,Ds_Complemento")
        strSQL.AppendLine("      ,Ds_ComplementoCob")
        strSQL.AppendLine("      ,Dt_Alteracao")
        strSQL.AppendLine("      ,Dt_FundNasc")
        strSQL.AppendLine("      ,Dt_Inclusao")
        strSQL.AppendLine("      ,Fl_IssRetido")
        strSQL.AppendLine("      ,Nm_Fantasia")
        strSQL.AppendLine("      ,Nm_Filiacao")
        strSQL.AppendLine("      ,Nm_Pessoa")
        strSQL.AppendLine("      ,No_Imovel")
        strSQL.AppendLine("      ,No_ImovelCob")
        strSQL.AppendLine("      ,No_TipoPessoa")

        Return strSQL.ToString

    End Function

End Class
