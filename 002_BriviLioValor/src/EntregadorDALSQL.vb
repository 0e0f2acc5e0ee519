' Builds SQL Server command text for delivery-person rows in the Entregador table and for the
' Pessoa rows they share a key with. Every function only assembles and returns a string. Parameter
' values never enter the text; each @-named placeholder in the result must be bound by the caller
' before execution. The read builders share one filter pattern: an argument of 0 or an empty
' string adds no condition, the first active filter opens a WHERE, and each later one is joined
' with And. The write statements name their placeholders with an underscore (@Cd_Entregador),
' while the read filters do not (@CdEntregador), so the two sets are bound differently.
Imports System.Text

''' <summary>
''' Has only Shared functions and no fields, so no state is carried between calls and the class is
''' never instantiated to use it.
''' </summary>
Friend Class EntregadorDALSQL
    ''' <summary>
    ''' Returns a single batch that reads the next Cd_Pessoa number and advances the counter inside
    ''' one transaction, so the read and the increment commit together or not at all.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder

        sql.AppendLine("BEGIN TRAN")
        ' Joins the digits of the counter and of Parametro.No_BD as text and then converts the
        ' result to integer. For example, No_Sequencial 57 and No_BD 3 give "57" + "3" = "573",
        ' which becomes 573. A concatenation longer than the integer range (above 2147483647)
        ' makes the conversion fail. The value returned is the counter before this batch
        ' increments it.
        sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' UPDLOCK with HOLDLOCK keeps the selected counter row locked until COMMIT, so a second
        ' caller running the same batch waits rather than reading the same number. Parametro has
        ' no join condition, so the query returns one row for each Parametro row.
        sql.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")
        ' The increment runs after the SELECT, so the caller receives the old value and the stored
        ' counter moves one ahead for the next call.
        sql.AppendLine("UPDATE SequenciadorGeral ")
        sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")
        sql.AppendLine("COMMIT TRAN")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Builds the full delivery-person listing with Pessoa data, address names and a row checksum.
    ''' Each optional argument adds one filter only when it differs from its default. With every
    ''' argument left at its default, no WHERE is written and all rows are returned.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdEntregador As Int32 = 0,
                                               Optional ByVal CdPessoaUsuaria As Int32 = 0,
                                               Optional ByVal CdCgcCpf As String = "",
                                               Optional ByVal NmEntregador As String = "") As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       Entregador.Cd_Entregador,")
        sql.AppendLine("       Entregador.Cd_PessoaUsuaria,")
        sql.AppendLine("       Entregador.Ic_Sincronizado,")
        sql.AppendLine("       Pessoa.Cd_Pessoa,")
        sql.AppendLine("       Pessoa.Nm_Pessoa As Nm_Entregador,")
        sql.AppendLine("       Pessoa.Cd_CgcCpf,")
        sql.AppendLine("       Pessoa.Cd_EpCob,")
        sql.AppendLine("       Pessoa.Cd_Ep,")
        sql.AppendLine("       Pessoa.Cd_IEstRg,")
        sql.AppendLine("       Pessoa.Cd_Telefone,")
        sql.AppendLine("       Pessoa.No_TipoPessoa,")
        sql.AppendLine("       Pessoa.Dt_FundNasc,")
        sql.AppendLine("       Pessoa.Nm_Fantasia,")
        sql.AppendLine("       Pessoa.Nm_Filiacao,")
        sql.AppendLine("       Pessoa.Fl_IssRetido,")
        sql.AppendLine("       Pessoa.No_Imovel,")
        sql.AppendLine("       Pessoa.Ds_ComplementoCob,")
        sql.AppendLine("       Pessoa.No_ImovelCob,")
        sql.AppendLine("       Pessoa.Cd_Bairro,")
        sql.AppendLine("       Pessoa.Nm_LogradouroCob,")
        sql.AppendLine("       Pessoa.Nm_Logradouro,")
        sql.AppendLine("       Pessoa.Cd_BairroCob,")
        sql.AppendLine("       Pessoa.Cd_CidadeCob,")
        sql.AppendLine("       Pessoa.Cd_UfCob,")
        sql.AppendLine("       Pessoa.Cd_UF,")
        sql.AppendLine("       Pessoa.Cd_Cidade,")
        sql.AppendLine("       Pessoa.Dt_Inclusao,")
        sql.AppendLine("       Pessoa.Cd_IMunicipal,")
        sql.AppendLine("       Pessoa.Ds_Complemento,")
        sql.AppendLine("       Pessoa.No_ChecksumPAF,")
        sql.AppendLine("       GrupoCliente.Nm_GrupoCliente,")
        sql.AppendLine("       UF.Ds_SiglaUF,")
        sql.AppendLine("       UFCob.Ds_SiglaUF As Ds_SiglaUFCob,")
        sql.AppendLine("       Cidade.Nm_Cidade,")
        sql.AppendLine("       CidadeCob.Nm_Cidade As Nm_CidadeCob,")
        sql.AppendLine("       Bairro.Nm_Bairro,")
        sql.AppendLine("       BairroCob.Nm_Bairro As Nm_BairroCob,")
        sql.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        sql.AppendLine("       Pessoa.Cd_TipoLogradouroCob,")
        ' In SQL Server, BINARY_CHECKSUM(*) hashes the columns of every table in the FROM clause,
        ' not just the listed columns. _obterNoCheckSumSQLSelect uses the same joins, so it yields
        ' the same value for an unchanged row.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Entregador")
        ' The inner join keeps only Entregador rows whose Cd_Entregador matches an existing
        ' Pessoa.Cd_Pessoa, so the two tables share the same key value.
        sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Entregador.Cd_Entregador")
        sql.AppendLine("       LEFT JOIN GrupoCliente On GrupoCliente.Cd_GrupoCliente = Entregador.Cd_Entregador")
        ' The main and billing (Cob) addresses use the same lookup tables twice under different
        ' aliases. Each is a LEFT JOIN, so a missing or unmatched code yields NULL names instead
        ' of dropping the row.
        sql.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        sql.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF = Pessoa.Cd_UFCob")
        sql.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        sql.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        sql.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        sql.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")
        sql.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        sql.AppendLine("       LEFT JOIN TipoLogradouro As TipoLogradouroCob On TipoLogradouroCob.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouroCob")

        ' Condicao starts as False, because that is the Boolean default in VB. It records whether
        ' a WHERE has been written yet, so the first active filter writes WHERE and every later
        ' one writes And.
        Dim Condicao As Boolean
        If CdEntregador <> 0 Then
            If Condicao = False Then
                sql.AppendLine("WHERE    ")
                Condicao = True
            Else
                sql.AppendLine("         And ")
            End If
            ' The placeholder here is @CdEntregador with no underscore. It differs from the
            ' @Cd_Entregador used by the insert, update and delete texts.
            sql.AppendLine("Entregador.Cd_Entregador=@CdEntregador")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Condicao = False Then
                sql.AppendLine("WHERE    ")
                Condicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Entregador.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' In VB string comparison, Nothing equals an empty string, so both a Nothing argument and
        ' "" skip this filter.
        If CdCgcCpf <> String.Empty Then
            If Condicao = False Then
                sql.AppendLine("WHERE    ")
                Condicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Pessoa.Cd_CgcCpf=@CdCgcCpf")
        End If

        ' The name is matched with LIKE against the bound value exactly as given. The caller must
        ' include any % or _ wildcards in the parameter, or the match behaves like equality.
        If NmEntregador <> "" Then
            If Condicao = False Then
                sql.AppendLine("WHERE    ")
                Condicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Pessoa.Nm_Pessoa LIKE @NmEntregador")
        End If

        ' The result ends with a line break because each piece is added with AppendLine.
        Return sql.ToString

    End Function

    ''' <summary>
    ''' Produces the same column list and joins as _consultarSQLSelect, but filters only by the two
    ''' codes. The ByRef arguments are only read here, never assigned. Zero for both returns every
    ''' delivery person.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdEntregador As Int32, ByRef CdPessoaUsuaria As Int32) As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       Entregador.Cd_Entregador,")
        sql.AppendLine("       Entregador.Cd_PessoaUsuaria,")
        sql.AppendLine("       Entregador.Ic_Sincronizado,")
        sql.AppendLine("       Pessoa.Cd_Pessoa,")
        sql.AppendLine("       Pessoa.Nm_Pessoa As Nm_Entregador,")
        sql.AppendLine("       Pessoa.Cd_CgcCpf,")
        sql.AppendLine("       Pessoa.Cd_EpCob,")
        sql.AppendLine("       Pessoa.Cd_Ep,")
        sql.AppendLine("       Pessoa.Cd_IEstRg,")
        sql.AppendLine("       Pessoa.Cd_Telefone,")
        sql.AppendLine("       Pessoa.No_TipoPessoa,")
        sql.AppendLine("       Pessoa.Dt_FundNasc,")
        sql.AppendLine("       Pessoa.Nm_Fantasia,")
        sql.AppendLine("       Pessoa.Nm_Filiacao,")
        sql.AppendLine("       Pessoa.Fl_IssRetido,")
        sql.AppendLine("       Pessoa.No_Imovel,")
        sql.AppendLine("       Pessoa.Ds_ComplementoCob,")
        sql.AppendLine("       Pessoa.No_ImovelCob,")
        sql.AppendLine("       Pessoa.Cd_Bairro,")
        sql.AppendLine("       Pessoa.Nm_LogradouroCob,")
        sql.AppendLine("       Pessoa.Nm_Logradouro,")
        sql.AppendLine("       Pessoa.Cd_BairroCob,")
        sql.AppendLine("       Pessoa.Cd_CidadeCob,")
        sql.AppendLine("       Pessoa.Cd_UfCob,")
        sql.AppendLine("       Pessoa.Cd_UF,")
        sql.AppendLine("       Pessoa.Cd_Cidade,")
        sql.AppendLine("       Pessoa.Dt_Inclusao,")
        sql.AppendLine("       Pessoa.Cd_IMunicipal,")
        sql.AppendLine("       Pessoa.Ds_Complemento,")
        sql.AppendLine("       Pessoa.No_ChecksumPAF,")
        sql.AppendLine("       GrupoCliente.Nm_GrupoCliente,")
        sql.AppendLine("       UF.Ds_SiglaUF,")
        sql.AppendLine("       UFCob.Ds_SiglaUF As Ds_SiglaUFCob,")
        sql.AppendLine("       Cidade.Nm_Cidade,")
        sql.AppendLine("       CidadeCob.Nm_Cidade As Nm_CidadeCob,")
        sql.AppendLine("       Bairro.Nm_Bairro,")
        sql.AppendLine("       BairroCob.Nm_Bairro As Nm_BairroCob,")
        sql.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        sql.AppendLine("       Pessoa.Cd_TipoLogradouroCob,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Entregador")
        sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Entregador.Cd_Entregador")
        sql.AppendLine("       LEFT JOIN GrupoCliente On GrupoCliente.Cd_GrupoCliente = Entregador.Cd_Entregador")
        sql.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        sql.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF = Pessoa.Cd_UFCob")
        sql.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        sql.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        sql.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        sql.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")
        sql.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        sql.AppendLine("       LEFT JOIN TipoLogradouro As TipoLogradouroCob On TipoLogradouroCob.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouroCob")

        ' Same WHERE/And sequencing as in _consultarSQLSelect. Passing both codes narrows the
        ' result to the single pair.
        Dim Condicao As Boolean
        If CdEntregador <> 0 Then
            If Condicao = False Then
                sql.AppendLine("WHERE    ")
                Condicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Entregador.Cd_Entregador=@CdEntregador")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Condicao = False Then
                sql.AppendLine("WHERE    ")
                Condicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Entregador.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Reads only the Entregador columns, with no joins. A row is found even when its Pessoa row or
    ''' address lookups are absent, which the joined selects would filter out or return with NULLs.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdEntregador As Int32, ByRef CdPessoaUsuaria As Int32) As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       Entregador.Cd_Entregador,")
        sql.AppendLine("       Entregador.Cd_PessoaUsuaria,")
        sql.AppendLine("       Entregador.Ic_Sincronizado")
        sql.AppendLine("FROM   Entregador")

        Dim Condicao As Boolean
        ' With both codes at 0 no WHERE is written, so any row in Entregador makes the result
        ' non-empty.
        If CdEntregador <> 0 Then
            If Condicao = False Then
                sql.AppendLine("WHERE    ")
                Condicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Entregador.Cd_Entregador=@CdEntregador")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Condicao = False Then
                sql.AppendLine("WHERE    ")
                Condicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Entregador.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns only the checksum, computed over the same FROM and joins as the full selects. The
    ''' value is therefore comparable with the No_CheckSum column read earlier for the same codes.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdEntregador As Int32, ByRef CdPessoaUsuaria As Int32) As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Entregador")
        sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Entregador.Cd_Entregador")
        sql.AppendLine("       LEFT JOIN GrupoCliente On GrupoCliente.Cd_GrupoCliente = Entregador.Cd_Entregador")
        sql.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        sql.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF = Pessoa.Cd_UFCob")
        sql.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        sql.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        sql.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        sql.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")
        sql.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        sql.AppendLine("       LEFT JOIN TipoLogradouro As TipoLogradouroCob On TipoLogradouroCob.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouroCob")

        Dim Condicao As Boolean
        ' The filters use the same placeholders as the full selects, so the same bound parameters
        ' can be reused for this query.
        If CdEntregador <> 0 Then
            If Condicao = False Then
                sql.AppendLine("WHERE    ")
                Condicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Entregador.Cd_Entregador=@CdEntregador")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Condicao = False Then
                sql.AppendLine("WHERE    ")
                Condicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Entregador.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Inserts only the three Entregador columns. The matching Pessoa row is written by
    ''' _consultarPessoaSQLInsert, and all three placeholders must be bound.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO Entregador")
        sql.AppendLine("           (Cd_Entregador")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Ic_Sincronizado)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_Entregador")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Ic_Sincronizado)")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Changes only Ic_Sincronizado. The row is located by both Cd_Entregador and Cd_PessoaUsuaria,
    ''' so a mismatched pair updates zero rows without an error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Update Entregador")
        sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("WHERE  Cd_Entregador = @Cd_Entregador")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Deletes by both codes together and touches only Entregador; the Pessoa row with the same
    ''' code is removed separately by _consultarPessoaSQLDelete.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   Entregador")
        sql.AppendLine("WHERE  Cd_Entregador = @Cd_Entregador")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Looks up delivery people by the Pessoa.Cd_CgcCpf value, returning the same columns as the
    ''' full selects.
    ''' </summary>
    Friend Shared Function _obterEntregadorPeloCdCgcCpf(ByVal CdCgcCpf As String) As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       Entregador.Cd_Entregador,")
        sql.AppendLine("       Entregador.Cd_PessoaUsuaria,")
        sql.AppendLine("       Entregador.Ic_Sincronizado,")
        sql.AppendLine("       Pessoa.Cd_Pessoa,")
        sql.AppendLine("       Pessoa.Nm_Pessoa As Nm_Entregador,")
        sql.AppendLine("       Pessoa.Cd_CgcCpf,")
        sql.AppendLine("       Pessoa.Cd_EpCob,")
        sql.AppendLine("       Pessoa.Cd_Ep,")
        sql.AppendLine("       Pessoa.Cd_IEstRg,")
        sql.AppendLine("       Pessoa.Cd_Telefone,")
        sql.AppendLine("       Pessoa.No_TipoPessoa,")
        sql.AppendLine("       Pessoa.Dt_FundNasc,")
        sql.AppendLine("       Pessoa.Nm_Fantasia,")
        sql.AppendLine("       Pessoa.Nm_Filiacao,")
        sql.AppendLine("       Pessoa.Fl_IssRetido,")
        sql.AppendLine("       Pessoa.No_Imovel,")
        sql.AppendLine("       Pessoa.Ds_ComplementoCob,")
        sql.AppendLine("       Pessoa.No_ImovelCob,")
        sql.AppendLine("       Pessoa.Cd_Bairro,")
        sql.AppendLine("       Pessoa.Nm_LogradouroCob,")
        sql.AppendLine("       Pessoa.Nm_Logradouro,")
        sql.AppendLine("       Pessoa.Cd_BairroCob,")
        sql.AppendLine("       Pessoa.Cd_CidadeCob,")
        sql.AppendLine("       Pessoa.Cd_UfCob,")
        sql.AppendLine("       Pessoa.Cd_UF,")
        sql.AppendLine("       Pessoa.Cd_Cidade,")
        sql.AppendLine("       Pessoa.Dt_Inclusao,")
        sql.AppendLine("       Pessoa.Cd_IMunicipal,")
        sql.AppendLine("       Pessoa.Ds_Complemento,")
        sql.AppendLine("       Pessoa.No_ChecksumPAF,")
        sql.AppendLine("       GrupoCliente.Nm_GrupoCliente,")
        sql.AppendLine("       UF.Ds_SiglaUF,")
        sql.AppendLine("       UFCob.Ds_SiglaUF As Ds_SiglaUFCob,")
        sql.AppendLine("       Cidade.Nm_Cidade,")
        sql.AppendLine("       CidadeCob.Nm_Cidade As Nm_CidadeCob,")
        sql.AppendLine("       Bairro.Nm_Bairro,")
        sql.AppendLine("       BairroCob.Nm_Bairro As Nm_BairroCob,")
        sql.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        sql.AppendLine("       Pessoa.Cd_TipoLogradouroCob,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Entregador")
        ' Unlike the other selects, Pessoa is LEFT joined here. With a CPF/CNPJ filter, rows
        ' without Pessoa still drop out, because the NULL Cd_CgcCpf fails the equality. With an
        ' empty argument, they appear with NULL Pessoa columns.
        sql.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Entregador.Cd_Entregador")
        sql.AppendLine("       LEFT JOIN GrupoCliente On GrupoCliente.Cd_GrupoCliente = Entregador.Cd_Entregador")
        sql.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        sql.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF = Pessoa.Cd_UFCob")
        sql.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        sql.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        sql.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        sql.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")
        sql.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        sql.AppendLine("       LEFT JOIN TipoLogradouro As TipoLogradouroCob On TipoLogradouroCob.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouroCob")

        Dim Condicao As Boolean
        ' Only one filter exists, yet it keeps the shared WHERE/And pattern. Nothing and "" both
        ' skip it and return every row.
        If CdCgcCpf <> String.Empty Then
            If Condicao = False Then
                sql.AppendLine("WHERE    ")
                Condicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Pessoa.Cd_CgcCpf=@CdCgcCpf")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Reads one Pessoa with its address names, a text label for No_TipoPessoa, and e-mail fields
    ''' from Cliente, when a Cliente row shares the code. CdPessoa of 0 omits the WHERE and lists
    ''' every Pessoa.
    ''' </summary>
    Friend Shared Function _obterPessoaSQL(ByRef CdPessoa As Int32) As String
        Dim strSql As New StringBuilder

        strSql.AppendLine("SELECT ")
        strSql.AppendLine("       Pessoa.Cd_Pessoa,")
        strSql.AppendLine("       Pessoa.Cd_Bairro,")
        strSql.AppendLine("       Pessoa.Cd_BairroCob,")
        strSql.AppendLine("       Pessoa.Cd_CgcCpf,")
        strSql.AppendLine("       Pessoa.Cd_Cidade,")
        strSql.AppendLine("       Pessoa.Cd_CidadeCob,")
        strSql.AppendLine("       Pessoa.Cd_Ep,")
        strSql.AppendLine("       Pessoa.Cd_EpCob,")
        strSql.AppendLine("       Pessoa.Cd_IEstRg,")
        strSql.AppendLine("       Pessoa.Cd_IMunicipal,")
        strSql.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        strSql.AppendLine("       Pessoa.Cd_TipoLogradouroCob,")
        strSql.AppendLine("       Pessoa.Cd_Telefone,")
        strSql.AppendLine("       Pessoa.Cd_UF,")
        strSql.AppendLine("       Pessoa.Cd_UfCob,")
        strSql.AppendLine("       Pessoa.Ds_Complemento,")
        strSql.AppendLine("       Pessoa.Ds_ComplementoCob,")
        strSql.AppendLine("       Pessoa.Dt_FundNasc,")
        strSql.AppendLine("       Pessoa.Dt_Inclusao,")
        strSql.AppendLine("       Pessoa.Fl_IssRetido,")
        strSql.AppendLine("       Pessoa.Ic_Sincronizado,")
        strSql.AppendLine("       Pessoa.Nm_Fantasia,")
        strSql.AppendLine("       Pessoa.Nm_Filiacao,")
        strSql.AppendLine("       Pessoa.Nm_Pessoa As Nm_Entregador,")
        strSql.AppendLine("       Pessoa.No_ChecksumPAF,")
        strSql.AppendLine("       Pessoa.No_Imovel,")
        strSql.AppendLine("       Pessoa.No_ImovelCob,")
        strSql.AppendLine("       Pessoa.No_TipoPessoa,")
        ' Turns the numeric person type into a label by the first matching WHEN. For example, 2
        ' gives 'JURIDICA' and 3 gives 'PRODUTORRURAL'; any value not listed, or NULL, falls to
        ' ELSE and gives an empty string.
        strSql.AppendLine("       Case No_TipoPessoa When 0 Then 'NENHUM' When 1 Then 'FISICA' When 2 Then 'JURIDICA' When 1 Then 'FISICA' When 3 Then 'PRODUTORRURAL' Else '' End As Ds_TipoPessoa,")
        strSql.AppendLine("       UF.Ds_SiglaUF,")
        strSql.AppendLine("       UFCob.Ds_SiglaUF As Ds_SiglaUFCob,")
        strSql.AppendLine("       Cidade.Nm_Cidade,")
        strSql.AppendLine("       CidadeCob.Nm_Cidade As Nm_CidadeCob,")
        strSql.AppendLine("       Pessoa.Nm_Logradouro,")
        strSql.AppendLine("       Pessoa.Nm_LogradouroCob,")
        strSql.AppendLine("       Bairro.Nm_Bairro,")
        strSql.AppendLine("       BairroCob.Nm_Bairro As Nm_BairroCob,")
        ' Cliente is LEFT joined on Cd_Cliente = Cd_Pessoa, so a Pessoa with no Cliente row still
        ' returns, with NULL e-mail columns.
        strSql.AppendLine("       Cliente.Nm_EMailContasPagar As Nm_EMailContasPagar,")
        strSql.AppendLine("       Cliente.Ds_EMail As Ds_EMailCliente,")
        ' Here the checksum covers Pessoa, the lookup tables and Cliente. Its value is not
        ' comparable with the Entregador checksums, whose FROM clause differs.
        strSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSql.AppendLine("FROM   Pessoa")
        strSql.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        strSql.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF =Pessoa.Cd_UFCob")
        strSql.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        strSql.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        strSql.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        strSql.AppendLine("       LEFT JOIN TipoLogradouro As TipoLogradouroCob On TipoLogradouroCob.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouroCob")
        strSql.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        strSql.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")
        strSql.AppendLine("       LEFT JOIN Cliente On Cliente.Cd_Cliente = Pessoa.Cd_Pessoa")

        Dim Condicao As Boolean
        If CdPessoa <> 0 Then
            If Condicao = False Then
                strSql.AppendLine("WHERE    ")
                Condicao = True
            Else
                strSql.AppendLine("         And ")
            End If
            strSql.AppendLine("Pessoa.Cd_Pessoa=@CdPessoa")
        End If

        Return strSql.ToString
    End Function

    ''' <summary>
    ''' Writes every stored Pessoa column, including the key. Cd_Pessoa is not generated by this
    ''' statement, so the caller must supply a number not yet in use; the identifier batch above
    ''' hands out numbers from the counter row named Cd_Pessoa.
    ''' </summary>
    Friend Shared Function _consultarPessoaSQLInsert() As String
        Dim sql As New StringBuilder

        ' The column list and the VALUES list follow the same order, one placeholder per column.
        ' Adding or removing a column means changing both lists at the same position.
        sql.AppendLine("INSERT INTO Pessoa")
        sql.AppendLine("           (Cd_Pessoa")
        sql.AppendLine("           ,Cd_Bairro")
        sql.AppendLine("           ,Cd_BairroCob")
        sql.AppendLine("           ,Cd_CgcCpf")
        sql.AppendLine("           ,Cd_Cidade")
        sql.AppendLine("           ,Cd_CidadeCob")
        sql.AppendLine("           ,Cd_Ep")
        sql.AppendLine("           ,Cd_EpCob")
        sql.AppendLine("           ,Cd_IEstRg")
        sql.AppendLine("           ,Cd_IMunicipal")
        sql.AppendLine("           ,Cd_TipoLogradouro")
        sql.AppendLine("           ,Cd_TipoLogradouroCob")
        sql.AppendLine("           ,Cd_Telefone")
        sql.AppendLine("           ,Cd_UF")
        sql.AppendLine("           ,Cd_UfCob")
        sql.AppendLine("           ,Ds_Complemento")
        sql.AppendLine("           ,Ds_ComplementoCob")
        sql.AppendLine("           ,Dt_FundNasc")
        sql.AppendLine("           ,Dt_Inclusao")
        sql.AppendLine("           ,Fl_IssRetido")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Nm_Fantasia")
        sql.AppendLine("           ,Nm_Filiacao")
        sql.AppendLine("           ,Nm_Pessoa")
        sql.AppendLine("           ,No_ChecksumPAF")
        sql.AppendLine("           ,No_Imovel")
        sql.AppendLine("           ,No_ImovelCob")
        sql.AppendLine("           ,No_TipoPessoa")
        sql.AppendLine("           ,Nm_Logradouro")
        sql.AppendLine("           ,Nm_LogradouroCob)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_Pessoa")
        sql.AppendLine("           ,@Cd_Bairro")
        sql.AppendLine("           ,@Cd_BairroCob")
        sql.AppendLine("           ,@Cd_CgcCpf")
        sql.AppendLine("           ,@Cd_Cidade")
        sql.AppendLine("           ,@Cd_CidadeCob")
        sql.AppendLine("           ,@Cd_Ep")
        sql.AppendLine("           ,@Cd_EpCob")
        sql.AppendLine("           ,@Cd_IEstRg")
        sql.AppendLine("           ,@Cd_IMunicipal")
        sql.AppendLine("           ,@Cd_TipoLogradouro")
        sql.AppendLine("           ,@Cd_TipoLogradouroCob")
        sql.AppendLine("           ,@Cd_Telefone")
        sql.AppendLine("           ,@Cd_UF")
        sql.AppendLine("           ,@Cd_UfCob")
        sql.AppendLine("           ,@Ds_Complemento")
        sql.AppendLine("           ,@Ds_ComplementoCob")
        sql.AppendLine("           ,@Dt_FundNasc")
        sql.AppendLine("           ,@Dt_Inclusao")
        sql.AppendLine("           ,@Fl_IssRetido")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Nm_Fantasia")
        sql.AppendLine("           ,@Nm_Filiacao")
        sql.AppendLine("           ,@Nm_Pessoa")
        sql.AppendLine("           ,@No_ChecksumPAF")
        sql.AppendLine("           ,@No_Imovel")
        sql.AppendLine("           ,@No_ImovelCob")
        sql.AppendLine("           ,@No_TipoPessoa")
        sql.AppendLine("           ,@Nm_Logradouro")
        sql.AppendLine("           ,@Nm_LogradouroCob)")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Overwrites every non-key column of one Pessoa, so each placeholder must be bound. A field
    ''' left out of the binding cannot be preserved by this statement.
    ''' </summary>
    Friend Shared Function _consultarPessoaSQLUpdate() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Update Pessoa")
        sql.AppendLine("SET    Cd_Bairro = @Cd_Bairro")
        sql.AppendLine("      ,Cd_BairroCob = @Cd_BairroCob")
        sql.AppendLine("      ,Cd_CgcCpf = @Cd_CgcCpf")
        sql.AppendLine("      ,Cd_Cidade = @Cd_Cidade")
        sql.AppendLine("      ,Cd_CidadeCob = @Cd_CidadeCob")
        sql.AppendLine("      ,Cd_Ep = @Cd_Ep")
        sql.AppendLine("      ,Cd_EpCob = @Cd_EpCob")
        sql.AppendLine("      ,Cd_IEstRg = @Cd_IEstRg")
        sql.AppendLine("      ,Cd_IMunicipal = @Cd_IMunicipal")
        sql.AppendLine("      ,Cd_TipoLogradouro = @Cd_TipoLogradouro")
        sql.AppendLine("      ,Cd_TipoLogradouroCob = @Cd_TipoLogradouroCob")
        sql.AppendLine("      ,Cd_Telefone = @Cd_Telefone")
        sql.AppendLine("      ,Cd_UF = @Cd_UF")
        sql.AppendLine("      ,Cd_UfCob = @Cd_UfCob")
        sql.AppendLine("      ,Ds_Complemento = @Ds_Complemento")
        sql.AppendLine("      ,Ds_ComplementoCob = @Ds_ComplementoCob")
        sql.AppendLine("      ,Dt_FundNasc = @Dt_FundNasc")
        sql.AppendLine("      ,Dt_Inclusao = @Dt_Inclusao")
        sql.AppendLine("      ,Fl_IssRetido = @Fl_IssRetido")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Nm_Fantasia = @Nm_Fantasia")
        sql.AppendLine("      ,Nm_Filiacao = @Nm_Filiacao")
        sql.AppendLine("      ,Nm_Pessoa = @Nm_Pessoa")
        sql.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        sql.AppendLine("      ,No_Imovel = @No_Imovel")
        sql.AppendLine("      ,No_ImovelCob = @No_ImovelCob")
        sql.AppendLine("      ,No_TipoPessoa = @No_TipoPessoa")
        sql.AppendLine("      ,Nm_Logradouro =@Nm_Logradouro")
        sql.AppendLine("      ,Nm_LogradouroCob =@Nm_LogradouroCob")
        ' Cd_Pessoa is used only to locate the row and is never changed. An unknown code updates
        ' zero rows.
        sql.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")


        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Deletes one Pessoa by its key. The filter is always present, unlike the optional filters of
    ''' the selects.
    ''' </summary>
    Friend Shared Function _consultarPessoaSQLDelete() As String
        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   Pessoa")
        sql.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Returns only Cd_Pessoa, enough to test whether the row exists.
    ''' </summary>
    Friend Shared Function _existePessoaSQLSelect(ByRef CdPessoa As Int32) As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       Pessoa.Cd_Pessoa")
        sql.AppendLine("FROM   Pessoa")

        Dim Condicao As Boolean
        ' A code of 0 writes no WHERE, so the query lists all Pessoa rows instead of testing for
        ' one.
        If CdPessoa <> 0 Then
            If Condicao = False Then
                sql.AppendLine("WHERE    ")
                Condicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Pessoa.Cd_Pessoa=@CdPessoa")
        End If

        Return sql.ToString


    End Function

End Class
