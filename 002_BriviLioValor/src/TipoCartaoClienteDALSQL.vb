' Builds SQL Server statement text for the TipoCartaoCliente table, keyed for filtering, updating
' and deleting by Cd_TipoCartao. The read queries join Pessoa twice, once for the client's name
' and once for the user company's name. The write statements touch only TipoCartaoCliente. The
' checksum builders mirror the freight-letter type ones: a per-row value in No_CheckSumPAF and a
' row count in CheckSumTabela.
Imports System.Text

Friend Class TipoCartaoClienteDALSQL
#Region "Constantes"

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim CSQLSelect As New StringBuilder

        Return CSQLSelect.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional CdTipoCartao As Int32 = 0) As String

        Dim CSQLSelect As New StringBuilder

        CSQLSelect.AppendLine("SELECT ")
        CSQLSelect.AppendLine("       TipoCartaoCliente.Cd_Cliente,")
        CSQLSelect.AppendLine("       TipoCartaoCliente.Cd_PessoaUsuaria,")
        CSQLSelect.AppendLine("       TipoCartaoCliente.Cd_TipoCartao,")
        CSQLSelect.AppendLine("       TipoCartaoCliente.Ic_Sincronizado,")
        CSQLSelect.AppendLine("       TipoCartaoCliente.No_Estabelecimento,")
        CSQLSelect.AppendLine("       TipoCartaoCliente.No_ProcedimentoAutorizacao,")
        CSQLSelect.AppendLine("       Pessoa.Nm_Pessoa As Nm_Cliente,")
        ' Both names come from Pessoa.Nm_Pessoa, so the aliases Nm_Cliente and Nm_EmpresaUsuaria
        ' keep the two result columns apart.
        CSQLSelect.AppendLine("       PessoaEmpresaUsuaria.Nm_Pessoa As Nm_EmpresaUsuaria,")
        CSQLSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        CSQLSelect.AppendLine("FROM   TipoCartaoCliente")
        ' These are inner joins, so a row whose Cd_Cliente or Cd_PessoaUsuaria has no matching
        ' Pessoa record is left out of the result.
        CSQLSelect.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = TipoCartaoCliente.Cd_Cliente")
        CSQLSelect.AppendLine("       INNER JOIN Pessoa As PessoaEmpresaUsuaria On PessoaEmpresaUsuaria.Cd_Pessoa = TipoCartaoCliente.Cd_PessoaUsuaria")


        'Implementação de Filtros

        Dim CExisteWhere As Boolean

        If CdTipoCartao <> 0 Then
            If CExisteWhere = False Then
                CSQLSelect.AppendLine("WHERE    ")
                CExisteWhere = True
            Else
                CSQLSelect.AppendLine("         And ")
            End If
            CSQLSelect.AppendLine("TipoCartaoCliente.Cd_TipoCartao=@CdTipoCartao")
        End If


        ''Permitir a informação de chave composta sendo vazia o resultado será retornado, no caso de valores inteiros 0, está valor não será persistido 

        Return CSQLSelect.ToString
    End Function

    ''' <summary>
    ''' Produces the same joined query as _consultarSQLSelect, with the code required; it is passed
    ''' ByRef but never modified here.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdTipoCartao As Int32) As String

        Dim CSQLSelect As New StringBuilder

        CSQLSelect.AppendLine("SELECT ")
        CSQLSelect.AppendLine("       TipoCartaoCliente.Cd_Cliente,")
        CSQLSelect.AppendLine("       TipoCartaoCliente.Cd_PessoaUsuaria,")
        CSQLSelect.AppendLine("       TipoCartaoCliente.Cd_TipoCartao,")
        CSQLSelect.AppendLine("       TipoCartaoCliente.Ic_Sincronizado,")
        CSQLSelect.AppendLine("       TipoCartaoCliente.No_Estabelecimento,")
        CSQLSelect.AppendLine("       TipoCartaoCliente.No_ProcedimentoAutorizacao,")
        CSQLSelect.AppendLine("       Pessoa.Nm_Pessoa As Nm_Cliente,")
        CSQLSelect.AppendLine("       PessoaEmpresaUsuaria.Nm_Pessoa As Nm_EmpresaUsuaria,")
        CSQLSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        CSQLSelect.AppendLine("FROM   TipoCartaoCliente")
        CSQLSelect.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = TipoCartaoCliente.Cd_Cliente")
        CSQLSelect.AppendLine("       INNER JOIN Pessoa As PessoaEmpresaUsuaria On PessoaEmpresaUsuaria.Cd_Pessoa = TipoCartaoCliente.Cd_PessoaUsuaria")

        'Implementação de Filtros

        Dim CExisteWhere As Boolean

        If CdTipoCartao <> 0 Then
            If CExisteWhere = False Then
                CSQLSelect.AppendLine("WHERE    ")
                CExisteWhere = True
            Else
                CSQLSelect.AppendLine("         And ")
            End If
            CSQLSelect.AppendLine("TipoCartaoCliente.Cd_TipoCartao=@CdTipoCartao")
        End If

        Return CSQLSelect.ToString
    End Function

    ''' <summary>
    ''' Checks presence with no joins, so it can find rows that the joined reads drop. Its columns
    ''' come in a different order from the other reads, which matters only to code that reads fields
    ''' by position.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdTipoCartao As Int32) As String
        Dim CSQLSelect As New StringBuilder

        CSQLSelect.AppendLine("SELECT ")
        CSQLSelect.AppendLine("       TipoCartaoCliente.Cd_TipoCartao,")
        CSQLSelect.AppendLine("       TipoCartaoCliente.Cd_PessoaUsuaria,")
        CSQLSelect.AppendLine("       TipoCartaoCliente.Cd_Cliente,")
        CSQLSelect.AppendLine("       TipoCartaoCliente.Ic_Sincronizado,")
        CSQLSelect.AppendLine("       TipoCartaoCliente.No_Estabelecimento,")
        CSQLSelect.AppendLine("       TipoCartaoCliente.No_ProcedimentoAutorizacao")
        CSQLSelect.AppendLine("FROM   TipoCartaoCliente")

        'Implementação de Filtros

        Dim CExisteWhere As Boolean

        If CdTipoCartao <> 0 Then
            If CExisteWhere = False Then
                CSQLSelect.AppendLine("WHERE    ")
                CExisteWhere = True
            Else
                CSQLSelect.AppendLine("         And ")
            End If
            CSQLSelect.AppendLine("TipoCartaoCliente.Cd_TipoCartao=@CdTipoCartao")
        End If

        Return CSQLSelect.ToString
    End Function

    ''' <summary>
    ''' Repeats the joins and filter of the read queries so that, for a given row, this checksum is
    ''' computed over the same FROM clause as their No_CheckSum column.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdTipoCartao As Int32) As String
        Dim CSQLSelect As New StringBuilder

        CSQLSelect.AppendLine("SELECT ")
        CSQLSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        CSQLSelect.AppendLine("FROM   TipoCartaoCliente")
        CSQLSelect.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = TipoCartaoCliente.Cd_Cliente")
        CSQLSelect.AppendLine("       INNER JOIN Pessoa As PessoaEmpresaUsuaria On PessoaEmpresaUsuaria.Cd_Pessoa = TipoCartaoCliente.Cd_PessoaUsuaria")

        'Implementação de Filtros

        Dim CExisteWhere As Boolean

        If CdTipoCartao <> 0 Then
            If CExisteWhere = False Then
                CSQLSelect.AppendLine("WHERE    ")
                CExisteWhere = True
            Else
                CSQLSelect.AppendLine("         And ")
            End If
            CSQLSelect.AppendLine("TipoCartaoCliente.Cd_TipoCartao=@CdTipoCartao")
        End If

        Return CSQLSelect.ToString
    End Function

    ''' <summary>
    ''' Inserts all six columns, including the Cd_TipoCartao key, from parameters the caller must
    ''' bind.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim CSQLInsert As New StringBuilder

        CSQLInsert.AppendLine("INSERT INTO TipoCartaoCliente")
        CSQLInsert.AppendLine("           (Cd_Cliente")
        CSQLInsert.AppendLine("           ,Cd_PessoaUsuaria")
        CSQLInsert.AppendLine("           ,Cd_TipoCartao")
        CSQLInsert.AppendLine("           ,Ic_Sincronizado")
        CSQLInsert.AppendLine("           ,No_Estabelecimento")
        CSQLInsert.AppendLine("           ,No_ProcedimentoAutorizacao)")
        CSQLInsert.AppendLine("VALUES")
        CSQLInsert.AppendLine("           (@Cd_Cliente")
        CSQLInsert.AppendLine("           ,@Cd_PessoaUsuaria")
        CSQLInsert.AppendLine("           ,@Cd_TipoCartao")
        CSQLInsert.AppendLine("           ,@Ic_Sincronizado")
        CSQLInsert.AppendLine("           ,@No_Estabelecimento")
        CSQLInsert.AppendLine("           ,@No_ProcedimentoAutorizacao)")

        Return CSQLInsert.ToString

    End Function

    ''' <summary>
    ''' Selects rows by Cd_TipoCartao, so every row sharing that value gets the new client, user
    ''' company and other values. Cd_TipoCartao itself is not rewritten.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim CSQLUpdate As New StringBuilder

        CSQLUpdate.AppendLine("Update TipoCartaoCliente")
        CSQLUpdate.AppendLine("SET    Cd_Cliente = @Cd_Cliente")
        CSQLUpdate.AppendLine("      ,Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        CSQLUpdate.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        CSQLUpdate.AppendLine("      ,No_Estabelecimento = @No_Estabelecimento")
        CSQLUpdate.AppendLine("      ,No_ProcedimentoAutorizacao = @No_ProcedimentoAutorizacao")
        CSQLUpdate.AppendLine("WHERE  Cd_TipoCartao = @Cd_TipoCartao")

        Return CSQLUpdate.ToString
    End Function

    Friend Shared Function _consultarSQLDelete() As String
        Dim CSQLDelete As New StringBuilder

        CSQLDelete.AppendLine("DELETE ")
        CSQLDelete.AppendLine("FROM   TipoCartaoCliente")
        CSQLDelete.AppendLine("WHERE  Cd_TipoCartao = @Cd_TipoCartao")

        Return CSQLDelete.ToString
    End Function

    ''' <summary>
    ''' Stores a checksum over the fixed literal and the five non-key columns. These must match
    ''' _selectValidarCheckSumDeRegistroPAFSQL exactly for its difference to be 0.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim CSQLUpdate As New StringBuilder

        CSQLUpdate.AppendLine("Update TipoCartaoCliente")
        CSQLUpdate.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Cliente")
        CSQLUpdate.AppendLine("      ,Cd_PessoaUsuaria")
        CSQLUpdate.AppendLine("      ,Ic_Sincronizado")
        CSQLUpdate.AppendLine("      ,No_Estabelecimento")
        CSQLUpdate.AppendLine("      ,No_ProcedimentoAutorizacao)")
        CSQLUpdate.AppendLine("WHERE  Cd_TipoCartao = @Cd_TipoCartao")

        Return CSQLUpdate.ToString
    End Function

    ''' <summary>
    ''' Records the current row count of TipoCartaoCliente under Nm_Tabela 'TipoCartaoCliente'; no
    ''' CheckSumTabela row means nothing is recorded.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim CSQLSelect As New StringBuilder

        CSQLSelect.AppendLine("UPDATE CheckSumTabela")
        CSQLSelect.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TipoCartaoCliente)")
        CSQLSelect.AppendLine("WHERE  Nm_Tabela = 'TipoCartaoCliente'")

        Return CSQLSelect.ToString
    End Function

    ''' <summary>
    ''' Returns the row count minus the stored count. Example: 3 rows against a stored 4 gives -1,
    ''' showing a row was removed without refreshing the stored count.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim CSQLSelect As New StringBuilder

        CSQLSelect.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        CSQLSelect.AppendLine("                             FROM   CheckSumTabela")
        CSQLSelect.AppendLine("                            WHERE  Nm_Tabela = 'TipoCartaoCliente') As Qt_DiferencaCheckSum")
        CSQLSelect.AppendLine("FROM   TipoCartaoCliente")

        Return CSQLSelect.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim CSQLSelect As New StringBuilder

        CSQLSelect.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Cliente")
        CSQLSelect.AppendLine("      ,Cd_PessoaUsuaria")
        CSQLSelect.AppendLine("      ,Ic_Sincronizado")
        CSQLSelect.AppendLine("      ,No_Estabelecimento")
        CSQLSelect.AppendLine("      ,No_ProcedimentoAutorizacao)")
        CSQLSelect.AppendLine("FROM   TipoCartaoCliente")
        CSQLSelect.AppendLine("WHERE  Cd_TipoCartao = @Cd_TipoCartao")

        Return CSQLSelect.ToString
    End Function

#End Region

End Class
