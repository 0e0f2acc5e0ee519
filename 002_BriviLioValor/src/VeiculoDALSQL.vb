Friend Class VeiculoDALSQL
#Region "Consulta"

   Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sqlQuery As New System.Text.StringBuilder

        Return sqlQuery.ToString()

    End Function
    ''' <summary>
    ''' Filtered listing. Each argument left at its default adds no condition, so a call with no
    ''' arguments returns every vehicle, and a code of 0 can never be searched for. Filters are
    ''' ANDed together in the order cliente, pessoa usuária, veículo, situação, nome.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdCliente As Int32 = 0, Optional CdPessoaUsuaria As Int32 = 0, Optional CdVeiculo As String = "", Optional NoSituacaoCredito As Int32 = 0, Optional NmCliente As String = "") As String
        Dim sqlQuery As New System.Text.StringBuilder

        sqlQuery.AppendLine("SELECT ")
        sqlQuery.AppendLine("       Veiculo.Cd_Cliente,")
        sqlQuery.AppendLine("       Veiculo.Cd_PessoaUsuaria,")
        sqlQuery.AppendLine("       Veiculo.Cd_Veiculo,")
        sqlQuery.AppendLine("       Veiculo.Ds_SituacaoCredito,")
        sqlQuery.AppendLine("       Veiculo.Fl_AbastecerSomento1VezDia,")
        sqlQuery.AppendLine("       Veiculo.Ic_Sincronizado,")
        sqlQuery.AppendLine("       Veiculo.Nm_Cor,")
        sqlQuery.AppendLine("       Veiculo.Nm_IdCliente,")
        sqlQuery.AppendLine("       Veiculo.Nm_InfFreAba,")
        sqlQuery.AppendLine("       Veiculo.Nm_Marca,")
        sqlQuery.AppendLine("       Veiculo.No_SituacaoCredito,")
        sqlQuery.AppendLine("       Veiculo.Tx_DesPag,")
        sqlQuery.AppendLine("       Veiculo.Vl_Limite,")
        sqlQuery.AppendLine("       Veiculo.Cd_CentroDeCustoCliente,")
        ' The client name comes from the LEFT JOIN, so it is NULL for a vehicle whose Cd_Cliente
        ' has no Pessoa row; the vehicle is still listed.
        sqlQuery.AppendLine("       Pessoa.Nm_Pessoa As Nm_Cliente,")
		' Maps the credit status to text: 2 gives LIBERADO, 3 gives BLOQUEADO, and any other
		' value, including NULL, gives NULL because the CASE has no ELSE.
		sqlQuery.AppendLine("       Case No_SituacaoCredito When 2 Then 'LIBERADO' When 3 Then 'BLOQUEADO' End As Ds_Situacao,")
        ' BINARY_CHECKSUM(*) covers every column of the joined row, so a change to either the
        ' Veiculo row or its Pessoa row changes No_CheckSum. It matches _obterNoCheckSumSQLSelect
        ' only while both keep the same FROM and JOIN.
        sqlQuery.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlQuery.AppendLine("FROM   Veiculo")
        sqlQuery.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Veiculo.Cd_Cliente")

        ' Starts as False by the VB default, which is what makes the first active filter write
        ' WHERE instead of And.
        Dim flgPrimeiraOcorrencia As Boolean
        If CdCliente <> 0 Then
            If Not flgPrimeiraOcorrencia Then
                sqlQuery.AppendLine("WHERE    ")
                flgPrimeiraOcorrencia = True
            Else
                sqlQuery.AppendLine("         And ")
            End If

            sqlQuery.AppendLine("Veiculo.Cd_Cliente=@CdCliente")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not flgPrimeiraOcorrencia Then
                sqlQuery.AppendLine("WHERE    ")
                flgPrimeiraOcorrencia = True
            Else
                sqlQuery.AppendLine("         And ")
            End If

            sqlQuery.AppendLine("Veiculo.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' Trim is called on CdVeiculo, so it must not be Nothing; a value of only spaces counts as
        ' no filter.
        If CdVeiculo.Trim <> "" Then
            If Not flgPrimeiraOcorrencia Then
                sqlQuery.AppendLine("WHERE    ")
                flgPrimeiraOcorrencia = True
            Else
                sqlQuery.AppendLine("         And ")
            End If

            ' Any % in the value switches to LIKE, and the caller supplies the wildcards. For
            ' example, "ABC%" matches every plate starting with ABC, while "ABC1234" is an exact
            ' comparison.
            If CdVeiculo.IndexOf("%") <> -1 Then
                ' Hyphens are removed on both sides, so "ABC-1234" and a stored "ABC1234" match.
                ' Only the column side is upper-cased, so case matching for the parameter depends
                ' on the value passed and on the column collation.
                sqlQuery.AppendLine("Upper(Replace(Cd_Veiculo,'-','')) Like Replace(@CdVeiculo,'-','')")
            Else
                sqlQuery.AppendLine("Upper(Replace(Cd_Veiculo,'-','')) =  Replace(@CdVeiculo,'-','')")
            End If
        End If

		If NoSituacaoCredito <> 0 Then
            If Not flgPrimeiraOcorrencia Then
                sqlQuery.AppendLine("WHERE    ")
                flgPrimeiraOcorrencia = True
            Else
                sqlQuery.AppendLine("         And ")
            End If

            sqlQuery.AppendLine("Veiculo.No_SituacaoCredito=@NoSituacaoCredito")
        End If

		' A Nothing name compares equal to String.Empty under VB string rules, so it adds no
		' filter, like "".
		If NmCliente <> String.Empty Then
            If Not flgPrimeiraOcorrencia Then
                sqlQuery.AppendLine("WHERE    ")
                flgPrimeiraOcorrencia = True
            Else
                sqlQuery.AppendLine("         And ")
            End If

            ' Always LIKE with no wildcards added here, so a partial name needs % in the bound
            ' @NmCliente.
            sqlQuery.AppendLine("Pessoa.Nm_Pessoa Like @NmCliente")
        End If

        ' Example: CdCliente=5 and CdVeiculo="ABC%" produce "WHERE Veiculo.Cd_Cliente=@CdCliente
        ' And Upper(Replace(Cd_Veiculo,'-','')) Like Replace(@CdVeiculo,'-','')"; the caller must
        ' bind exactly those two parameters.
        Return sqlQuery.ToString()
    End Function

    ''' <summary>
    ''' Same columns, join and checksum as _consultarSQLSelect, filtered only by pessoa usuária and
    ''' vehicle code. With 0 and a blank code it has no WHERE and returns all rows, so a
    ''' single-record read depends on the caller passing both keys.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdVeiculo As String) As String
        Dim sqlQuery As New System.Text.StringBuilder

        sqlQuery.AppendLine("SELECT ")
        sqlQuery.AppendLine("       Veiculo.Cd_Cliente,")
        sqlQuery.AppendLine("       Veiculo.Cd_PessoaUsuaria,")
        sqlQuery.AppendLine("       Veiculo.Cd_Veiculo,")
        sqlQuery.AppendLine("       Veiculo.Ds_SituacaoCredito,")
        sqlQuery.AppendLine("       Veiculo.Fl_AbastecerSomento1VezDia,")
        sqlQuery.AppendLine("       Veiculo.Ic_Sincronizado,")
        sqlQuery.AppendLine("       Veiculo.Nm_Cor,")
        sqlQuery.AppendLine("       Veiculo.Nm_IdCliente,")
        sqlQuery.AppendLine("       Veiculo.Nm_InfFreAba,")
        sqlQuery.AppendLine("       Veiculo.Nm_Marca,")
        sqlQuery.AppendLine("       Veiculo.No_SituacaoCredito,")
        sqlQuery.AppendLine("       Veiculo.Tx_DesPag,")
        sqlQuery.AppendLine("       Veiculo.Vl_Limite,")
        sqlQuery.AppendLine("       Veiculo.Cd_CentroDeCustoCliente,")
		sqlQuery.AppendLine("       Pessoa.Nm_Pessoa As Nm_Cliente,")
		sqlQuery.AppendLine("       Case No_SituacaoCredito When 2 Then 'LIBERADO' When 3 Then 'BLOQUEADO' End As Ds_Situacao,")
        sqlQuery.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlQuery.AppendLine("FROM   Veiculo")
		sqlQuery.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Veiculo.Cd_Cliente")

        Dim flgPrimeiraOcorrencia As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not flgPrimeiraOcorrencia Then
                sqlQuery.AppendLine("WHERE    ")
                flgPrimeiraOcorrencia = True
            Else
                sqlQuery.AppendLine("         And ")
            End If

            sqlQuery.AppendLine("Veiculo.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdVeiculo.Trim <> "" Then
            If Not flgPrimeiraOcorrencia Then
                sqlQuery.AppendLine("WHERE    ")
                flgPrimeiraOcorrencia = True
            Else
                sqlQuery.AppendLine("         And ")
            End If

            If CdVeiculo.IndexOf("%") <> -1 Then
                sqlQuery.AppendLine("Upper(Replace(Cd_Veiculo,'-','')) Like Replace(@CdVeiculo,'-','')")
            Else
                sqlQuery.AppendLine("Upper(Replace(Cd_Veiculo,'-','')) =  Replace(@CdVeiculo,'-','')")
            End If
        End If

        Return sqlQuery.ToString()
    End Function

    ''' <summary>
    ''' Reads the vehicle columns without the Pessoa join, the status text or the checksum, using
    ''' the same two optional key filters.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdVeiculo As String) As String
        Dim sqlQuery As New System.Text.StringBuilder

        sqlQuery.AppendLine("SELECT ")
        sqlQuery.AppendLine("       Veiculo.Cd_PessoaUsuaria,")
        sqlQuery.AppendLine("       Veiculo.Cd_Cliente,")
        sqlQuery.AppendLine("       Veiculo.Cd_Veiculo,")
        sqlQuery.AppendLine("       Veiculo.Ds_SituacaoCredito,")
        sqlQuery.AppendLine("       Veiculo.Fl_AbastecerSomento1VezDia,")
        sqlQuery.AppendLine("       Veiculo.Ic_Sincronizado,")
        sqlQuery.AppendLine("       Veiculo.Nm_Cor,")
        sqlQuery.AppendLine("       Veiculo.Nm_IdCliente,")
        sqlQuery.AppendLine("       Veiculo.Nm_InfFreAba,")
        sqlQuery.AppendLine("       Veiculo.Nm_Marca,")
        sqlQuery.AppendLine("       Veiculo.No_SituacaoCredito,")
        sqlQuery.AppendLine("       Veiculo.Tx_DesPag,")
        sqlQuery.AppendLine("       Veiculo.Vl_Limite,")
        sqlQuery.AppendLine("       Veiculo.Cd_CentroDeCustoCliente")
        sqlQuery.AppendLine("FROM   Veiculo")

        Dim flgPrimeiraOcorrencia As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not flgPrimeiraOcorrencia Then
                sqlQuery.AppendLine("WHERE    ")
                flgPrimeiraOcorrencia = True
            Else
                sqlQuery.AppendLine("         And ")
            End If

            sqlQuery.AppendLine("Veiculo.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdVeiculo.Trim <> "" Then
            If Not flgPrimeiraOcorrencia Then
                sqlQuery.AppendLine("WHERE    ")
                flgPrimeiraOcorrencia = True
            Else
                sqlQuery.AppendLine("         And ")
            End If

            ' Always an equality test, unlike the fetch builders, so a % in CdVeiculo is compared
            ' as a literal character instead of acting as a wildcard.
            sqlQuery.AppendLine("Upper(Replace(Cd_Veiculo,'-','')) =  Replace(@CdVeiculo,'-','')")
        End If

        Return sqlQuery.ToString()
    End Function

    ''' <summary>
    ''' Returns only the checksum, computed over the same Veiculo LEFT JOIN Pessoa row as the select
    ''' builders, so its value can be compared with a No_CheckSum read earlier to detect that the
    ''' record or its client changed since then.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdVeiculo As String) As String
        Dim sqlQuery As New System.Text.StringBuilder

        sqlQuery.AppendLine("SELECT ")
        sqlQuery.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlQuery.AppendLine("FROM   Veiculo")
		sqlQuery.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Veiculo.Cd_Cliente")

        Dim flgPrimeiraOcorrencia As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not flgPrimeiraOcorrencia Then
                sqlQuery.AppendLine("WHERE    ")
                flgPrimeiraOcorrencia = True
            Else
                sqlQuery.AppendLine("         And ")
            End If

            sqlQuery.AppendLine("Veiculo.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdVeiculo.Trim <> "" Then
            If Not flgPrimeiraOcorrencia Then
                sqlQuery.AppendLine("WHERE    ")
                flgPrimeiraOcorrencia = True
            Else
                sqlQuery.AppendLine("         And ")
            End If

            sqlQuery.AppendLine("Upper(Replace(Cd_Veiculo,'-','')) =  Replace(@CdVeiculo,'-','')")
        End If

        Return sqlQuery.ToString()
    End Function

    ''' <summary>
    ''' Inserts all fourteen data columns from underscore-named parameters; No_CheckSumPAF is not
    ''' set here and is filled in by _selectUpDateCheckSumDeRegistroPAFSQL.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sqlQuery As New System.Text.StringBuilder
        sqlQuery.AppendLine("INSERT INTO Veiculo")
        sqlQuery.AppendLine("           (Cd_Cliente")
        sqlQuery.AppendLine("           ,Cd_PessoaUsuaria")
        sqlQuery.AppendLine("           ,Cd_Veiculo")
        sqlQuery.AppendLine("           ,Ds_SituacaoCredito")
        sqlQuery.AppendLine("           ,Fl_AbastecerSomento1VezDia")
        sqlQuery.AppendLine("           ,Ic_Sincronizado")
        sqlQuery.AppendLine("           ,Nm_Cor")
        sqlQuery.AppendLine("           ,Nm_IdCliente")
        sqlQuery.AppendLine("           ,Nm_InfFreAba")
        sqlQuery.AppendLine("           ,Nm_Marca")
        sqlQuery.AppendLine("           ,No_SituacaoCredito")
        sqlQuery.AppendLine("           ,Tx_DesPag")
        sqlQuery.AppendLine("           ,Vl_Limite")
        sqlQuery.AppendLine("           ,Cd_CentroDeCustoCliente)")
        sqlQuery.AppendLine("VALUES")
        sqlQuery.AppendLine("           (@Cd_Cliente")
        sqlQuery.AppendLine("           ,@Cd_PessoaUsuaria")
        sqlQuery.AppendLine("           ,@Cd_Veiculo")
        sqlQuery.AppendLine("           ,@Ds_SituacaoCredito")
        sqlQuery.AppendLine("           ,@Fl_AbastecerSomento1VezDia")
        sqlQuery.AppendLine("           ,@Ic_Sincronizado")
        sqlQuery.AppendLine("           ,@Nm_Cor")
        sqlQuery.AppendLine("           ,@Nm_IdCliente")
        sqlQuery.AppendLine("           ,@Nm_InfFreAba")
        sqlQuery.AppendLine("           ,@Nm_Marca")
        sqlQuery.AppendLine("           ,@No_SituacaoCredito")
        sqlQuery.AppendLine("           ,@Tx_DesPag")
        sqlQuery.AppendLine("           ,@Vl_Limite")
        sqlQuery.AppendLine("           ,@Cd_CentroDeCustoCliente)")

        Return sqlQuery.ToString()
    End Function

    ''' <summary>
    ''' Updates every data column except the two key columns, which only locate the row and so
    ''' cannot be changed through this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sqlQuery As New System.Text.StringBuilder

		sqlQuery.AppendLine("Update Veiculo")
		sqlQuery.AppendLine("SET    Cd_Cliente = @Cd_Cliente")
		sqlQuery.AppendLine("      ,Ds_SituacaoCredito = @Ds_SituacaoCredito")
		sqlQuery.AppendLine("      ,Fl_AbastecerSomento1VezDia = @Fl_AbastecerSomento1VezDia")
		sqlQuery.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
		sqlQuery.AppendLine("      ,Nm_Cor = @Nm_Cor")
		sqlQuery.AppendLine("      ,Nm_IdCliente = @Nm_IdCliente")
		sqlQuery.AppendLine("      ,Nm_InfFreAba = @Nm_InfFreAba")
		sqlQuery.AppendLine("      ,Nm_Marca = @Nm_Marca")
		sqlQuery.AppendLine("      ,No_SituacaoCredito = @No_SituacaoCredito")
		sqlQuery.AppendLine("      ,Tx_DesPag = @Tx_DesPag")
		sqlQuery.AppendLine("      ,Vl_Limite = @Vl_Limite")
        sqlQuery.AppendLine("      ,Cd_CentroDeCustoCliente = @Cd_CentroDeCustoCliente")
		' The key match is exact, with no hyphen removal or upper-casing, so Cd_Veiculo must be
		' bound exactly as stored, unlike in the select filters.
		sqlQuery.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		sqlQuery.AppendLine("       And Cd_Veiculo = @Cd_Veiculo")

        Return sqlQuery.ToString()
    End Function

    ''' <summary>
    ''' Deletes by the same exact two-column key as the update.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sqlQuery As New System.Text.StringBuilder
        sqlQuery.AppendLine("DELETE ")
		sqlQuery.AppendLine("FROM   Veiculo")
		sqlQuery.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		sqlQuery.AppendLine("       And Cd_Veiculo = @Cd_Veiculo")

        Return sqlQuery.ToString()
    End Function

#End Region

#Region "PAF"

    ''' <summary>
    ''' Stores in No_CheckSumPAF a checksum of a fixed literal followed by the data columns of one
    ''' row. The key columns are not part of the hash.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sqlQuery As New System.Text.StringBuilder

        sqlQuery.AppendLine("Update Veiculo")
        ' BINARY_CHECKSUM depends on argument order, so this literal and column list must stay
        ' identical, in the same order, to those in _selectValidarCheckSumDeRegistroPAFSQL, or
        ' every validation reports a difference.
        sqlQuery.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Cliente")
		sqlQuery.AppendLine("      ,Ds_SituacaoCredito")
		sqlQuery.AppendLine("      ,Fl_AbastecerSomento1VezDia")
		sqlQuery.AppendLine("      ,Ic_Sincronizado")
		sqlQuery.AppendLine("      ,Nm_Cor")
		sqlQuery.AppendLine("      ,Nm_IdCliente")
		sqlQuery.AppendLine("      ,Nm_InfFreAba")
		sqlQuery.AppendLine("      ,Nm_Marca")
		sqlQuery.AppendLine("      ,No_SituacaoCredito")
		sqlQuery.AppendLine("      ,Tx_DesPag")
		sqlQuery.AppendLine("      ,Vl_Limite")
        sqlQuery.AppendLine("      ,Cd_CentroDeCustoCliente)")

        sqlQuery.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sqlQuery.AppendLine("       And Cd_Veiculo = @Cd_Veiculo")

        Return sqlQuery.ToString()
    End Function

    ''' <summary>
    ''' The table-level value stored for Veiculo is just the current row count, so it needs
    ''' re-running after each insert or delete for the validation to return 0.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sqlQuery As New System.Text.StringBuilder

        sqlQuery.AppendLine("UPDATE CheckSumTabela")
        ' Count(*) never returns NULL, so the IsNull here does not change the result. If
        ' CheckSumTabela has no 'Veiculo' row, the update affects no rows.
        sqlQuery.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Veiculo)")
        sqlQuery.AppendLine("WHERE  Nm_Tabela = 'Veiculo'")

        Return sqlQuery.ToString()
    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count. For example, 120 rows against a stored
    ''' 118 gives 2, and 0 means the row count matches the last update.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sqlQuery As New System.Text.StringBuilder

        ' When CheckSumTabela has no 'Veiculo' row, the subquery yields NULL and so does
        ' Qt_DiferencaCheckSum.
        sqlQuery.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sqlQuery.AppendLine("                             FROM   CheckSumTabela")
        sqlQuery.AppendLine("                            WHERE  Nm_Tabela = 'Veiculo') As Qt_DiferencaCheckSum")
        sqlQuery.AppendLine("FROM   Veiculo")

        Return sqlQuery.ToString()
    End Function

    ''' <summary>
    ''' Returns the stored per-row checksum minus a fresh one over the same literal and columns. 0
    ''' means the data columns are unchanged since the last update; NULL results when No_ChecksumPAF
    ''' was never filled.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sqlQuery As New System.Text.StringBuilder

        sqlQuery.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Cliente")
        sqlQuery.AppendLine("      ,Ds_SituacaoCredito")
        sqlQuery.AppendLine("      ,Fl_AbastecerSomento1VezDia")
        sqlQuery.AppendLine("      ,Ic_Sincronizado")
        sqlQuery.AppendLine("      ,Nm_Cor")
        sqlQuery.AppendLine("      ,Nm_IdCliente")
        sqlQuery.AppendLine("      ,Nm_InfFreAba")
        sqlQuery.AppendLine("      ,Nm_Marca")
        sqlQuery.AppendLine("      ,No_SituacaoCredito")
        sqlQuery.AppendLine("      ,Tx_DesPag")
        sqlQuery.AppendLine("      ,Vl_Limite")
        sqlQuery.AppendLine("      ,Cd_CentroDeCustoCliente)")
        sqlQuery.AppendLine("FROM   Veiculo")
        sqlQuery.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sqlQuery.AppendLine("       And Cd_Veiculo = @Cd_Veiculo")


        Return sqlQuery.ToString()
    End Function

#End Region

#Region " Importação de Pessoas"

    Friend Shared Function _atualizarClienteNoVeiculoSQL() As String
        Dim sqlQuery As New System.Text.StringBuilder

        sqlQuery.AppendLine("UpDate  Veiculo")
        sqlQuery.AppendLine("Set     Cd_Cliente =@CdCliente")
        sqlQuery.AppendLine("WHERE   Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlQuery.AppendLine("        And Cd_Veiculo = @CdVeiculo")

        Return sqlQuery.ToString()
    End Function

#End Region

    ''' <summary>
    ''' Reads Qt_Unidade for a product from the table of products allowed by the vehicle's client
    ''' cost centre, matched on the vehicle's pessoa usuária, client and cost centre.
    ''' </summary>
    Friend Shared Function _consultarQtPermitidaPorCentroDeCustoSQL() As String
        Dim sqlQuery As New System.Text.StringBuilder

        sqlQuery.AppendLine("SELECT IsNull(ProdutoPermitidoCentroDeCustoCliente.Qt_Unidade,0) As Qt_Permitido")
        sqlQuery.AppendLine("FROM   Veiculo")
        sqlQuery.AppendLine("       LEFT JOIN CentroDeCustoCliente ON CentroDeCustoCliente.Cd_PessoaUsuaria = Veiculo.Cd_PessoaUsuaria")
        sqlQuery.AppendLine("                 And CentroDeCustoCliente.Cd_Cliente = Veiculo.Cd_Cliente")
        sqlQuery.AppendLine("                 And CentroDeCustoCliente.Cd_CentroDeCustoCliente = Veiculo.Cd_CentroDeCustoCliente")
        sqlQuery.AppendLine("       LEFT JOIN ProdutoPermitidoCentroDeCustoCliente ON ProdutoPermitidoCentroDeCustoCliente.Cd_PessoaUsuaria = Veiculo.Cd_PessoaUsuaria")
        sqlQuery.AppendLine("                 And ProdutoPermitidoCentroDeCustoCliente.Cd_Cliente = Veiculo.Cd_Cliente")
        sqlQuery.AppendLine("                 And ProdutoPermitidoCentroDeCustoCliente.Cd_CentroDeCustoCliente = Veiculo.Cd_CentroDeCustoCliente")
        sqlQuery.AppendLine("WHERE  Veiculo.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlQuery.AppendLine("       And Veiculo.Cd_Cliente = @CdCliente")
        sqlQuery.AppendLine("       And Veiculo.Cd_Veiculo = @CdVeiculo")
        ' Because this condition is in WHERE, a vehicle with no matching permitted-product row
        ' yields no row at all rather than a 0, so callers must handle an empty result as well as
        ' Qt_Permitido.
        sqlQuery.AppendLine("       And ProdutoPermitidoCentroDeCustoCliente.Cd_Produto = @CdProduto")


        Return sqlQuery.ToString()
    End Function

    Friend Shared Function _obterAcumuloSQL() As String
        Dim sqlQuery As New System.Text.StringBuilder
		sqlQuery.AppendLine("SELECT IsNull((SELECT ISNULL(Sum(CupomFiscal.Vl_TotalLiquido),0) AS SomaDeVl_TotalLiquido")
        sqlQuery.AppendLine("       FROM   CupomFiscal")
        sqlQuery.AppendLine("       WHERE  CupomFiscal.Cd_PessoaUsuaria = Veiculo.Cd_PessoaUsuaria")
		sqlQuery.AppendLine("              AND CupomFiscal.Cd_Cliente= @CdCliente")
		' The mode is read while the text is built, so a cached string keeps the mode in effect
		' when it was built. Mode 1 adds the Fl_Fechada filter for coupons; the coupon due-date
		' filter applies in every mode.
		If Contexto.EmpresaUsuariaBO.NoModoCalcularAcumuloVeiculo = 1 Then
			sqlQuery.AppendLine("              AND CupomFiscal.Fl_Fechada = 'N'")
		End If
		' BETWEEN is inclusive, so sale types 10 and 19 are both counted.
		sqlQuery.AppendLine("              AND CupomFiscal.Cd_TipoVenda Between 10 And 19")
        sqlQuery.AppendLine("              AND CupomFiscal.Ic_Excluido = 0")
        sqlQuery.AppendLine("              AND CupomFiscal.Cd_Veiculo = Veiculo.Cd_Veiculo")
        ' Converting to Date drops the time part, so any coupon due at any hour of the
        ' @DtVencimento day is summed.
        sqlQuery.AppendLine("              AND CONVERT(Date,CupomFiscal.Dt_Vencimento) = @DtVencimento) +")
        sqlQuery.AppendLine("       (SELECT ISNULL(Sum(NotaSaidaAcumulado.Vl_TotalLiquido),0)")
        sqlQuery.AppendLine("        FROM   NotaSaida As NotaSaidaAcumulado")
        sqlQuery.AppendLine("        WHERE  NotaSaidaAcumulado.Cd_PessoaUsuaria = Veiculo.Cd_PessoaUsuaria")
        sqlQuery.AppendLine("               AND NotaSaidaAcumulado.Cd_Pessoa = @CdCliente")
        sqlQuery.AppendLine("               And NotaSaidaAcumulado.Cd_Operacao = 10")
        sqlQuery.AppendLine("               And NotaSaidaAcumulado.Cd_TipoNF = 104")
        sqlQuery.AppendLine("               AND NotaSaidaAcumulado.Cd_TipoVenda Between 10 And 19")
        sqlQuery.AppendLine("               AND NotaSaidaAcumulado.No_StatusNFe IN (0,1,4)")
        sqlQuery.AppendLine("               AND NotaSaidaAcumulado.Cd_Veiculo = Veiculo.Cd_Veiculo")

		' In mode 1, notes are filtered by Ic_Faturado, with NULL counted as 0, instead of by due
		' date. Both branches close the NotaSaida subquery and the outer IsNull, so these closing
		' parentheses must be kept in whichever branch is edited.
		If Contexto.EmpresaUsuariaBO.NoModoCalcularAcumuloVeiculo = 1 Then
			sqlQuery.AppendLine("               AND IsNull(NotaSaidaAcumulado.Ic_Faturado,0) = 0),0) As Vl_Acumulodo")
		Else
			sqlQuery.AppendLine("               AND CONVERT(Date,NotaSaidaAcumulado.Dt_Vencimento) = @DtVencimento),0) As Vl_Acumulodo")
		End If

        ' The subqueries are correlated to this Veiculo row, so an exact key match yields one row
        ' and a vehicle not found yields no row.
        sqlQuery.AppendLine("FROM   Veiculo")
        sqlQuery.AppendLine("WHERE  Veiculo.Cd_PessoaUsuaria  = @CdPessoaUsuaria")
        sqlQuery.AppendLine("       And Veiculo.Cd_Veiculo = @CdVeiculo")

        Return sqlQuery.ToString()
    End Function

End Class
