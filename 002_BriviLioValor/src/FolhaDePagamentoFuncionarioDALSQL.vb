' Builds SQL Server command texts for the FolhaDePagamentoFuncionario table and returns them as
' plain strings. No connection is opened and no values are bound here, so the caller must add
' parameters whose names match the placeholders each method emits. Every select builder follows
' one pattern: a fixed column list and joins, then one WHERE or And line for each filter argument
' that is non-zero or non-empty, so a zero or empty argument leaves that column unfiltered. Filter
' placeholders have no underscore (@CdFuncionario), while the insert, update, delete and checksum
' texts keep it (@Cd_Funcionario). A row is identified by Cd_FolhaDePagamento, Cd_Funcionario and
' Cd_PessoaUsuaria together, and the validation queries rely on a row count kept in CheckSumTabela
' and on a per-row No_CheckSumPAF.
Option Compare Binary

Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Text

Friend Class FolhaDePagamentoFuncionarioDALSQL

#Region "SQL Select Identificador"

  Friend Shared Function _consultarSQLSelectIdentificador() As String

    Dim consultaSQL As New StringBuilder

    Return consultaSQL.ToString()

  End Function

#End Region

#Region "SQL Select"

  ''' <summary>
  ''' General search text. Any mix of the six filters can be given; each non-zero or non-empty one
  ''' adds an equality or LIKE condition, joined by And. With every argument left at its default,
  ''' the text has no WHERE and returns all rows of the join.
  ''' </summary>
  Friend Shared Function _consultarSQLSelect(Optional CdFolhaDePagamento As Integer = 0,
                                              Optional CdFuncionario As Integer = 0,
                                              Optional CdPessoaUsuaria As Integer = 0,
                                              Optional CdVale As Integer = 0,
                                              Optional NoContasAPagar As Integer = 0,
                                              Optional NmFuncionario As String = "") As String

    Dim consultaSQL As New StringBuilder

    consultaSQL.AppendLine("SELECT ")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Cd_PessoaUsuaria,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Cd_FolhaDePagamento,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Cd_Funcionario,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Cd_Vale,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Ic_Sincronizado,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.No_ContasAPagar,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Vl_ContaRecebida,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Vl_Descontos,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Vl_Salario,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Vl_Saldo,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Cd_TipoDocumentoDespesa,")
    consultaSQL.AppendLine("       TipoDocumentoDespesa.Nm_TipoDocumentoDespesa,")
    consultaSQL.AppendLine("       FolhaDePagamento.Ds_FolhaDePagamento,")
    consultaSQL.AppendLine("       Pessoa.Nm_Pessoa,")
    ' BINARY_CHECKSUM(*) covers the columns of every table in the FROM clause, not just the listed
    ' ones. A change in the joined FolhaDePagamento, TipoDocumentoDespesa or Pessoa rows therefore
    ' also changes No_CheckSum.
    consultaSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    consultaSQL.AppendLine("FROM   FolhaDePagamentoFuncionario")
    ' Because this is an inner join, a row whose payroll header (matched on both Cd_PessoaUsuaria
    ' and Cd_FolhaDePagamento) is missing is left out of the result.
    consultaSQL.AppendLine("       INNER JOIN FolhaDePagamento On FolhaDePagamento.Cd_PessoaUsuaria  = FolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
    consultaSQL.AppendLine("                                   And FolhaDePagamento.Cd_FolhaDePagamento = FolhaDePagamentoFuncionario.Cd_FolhaDePagamento")
    ' This is a left join so that rows with a null or unmatched Cd_TipoDocumentoDespesa are still
    ' returned, with Nm_TipoDocumentoDespesa as NULL.
    consultaSQL.AppendLine("       LEFT JOIN TipoDocumentoDespesa On TipoDocumentoDespesa.Cd_TipoDocumentoDespesa  = FolhaDePagamentoFuncionario.Cd_TipoDocumentoDespesa ")
    ' Because this is an inner join on Cd_Funcionario, a row whose employee has no Pessoa record
    ' is dropped.
    consultaSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa  = FolhaDePagamentoFuncionario.Cd_Funcionario ")

    ' blnWhere starts as False (the VB default), so the first active filter writes WHERE and each
    ' later one writes And. For example, CdFuncionario = 5 and CdVale = 9 give "WHERE
    ' Cd_Funcionario=@CdFuncionario And Cd_Vale=@CdVale".
    Dim blnWhere As Boolean

    ' Zero is the "no filter" marker, so a real key value of 0 cannot be searched for through this
    ' method.
    If CdFolhaDePagamento <> 0 Then

      If blnWhere = False Then
        consultaSQL.AppendLine("WHERE    ")

        blnWhere = True

      Else
        consultaSQL.AppendLine("         And ")

      End If

      ' Only the placeholder name goes into the text. The caller must supply @CdFolhaDePagamento
      ' whenever the argument was non-zero, or the command fails for a missing parameter.
      consultaSQL.AppendLine("FolhaDePagamentoFuncionario.Cd_FolhaDePagamento=@CdFolhaDePagamento")

    End If

    If CdFuncionario <> 0 Then

      If blnWhere = False Then
        consultaSQL.AppendLine("WHERE    ")

        blnWhere = True

      Else
        consultaSQL.AppendLine("         And ")

      End If

      consultaSQL.AppendLine("FolhaDePagamentoFuncionario.Cd_Funcionario=@CdFuncionario")

    End If

    If CdPessoaUsuaria <> 0 Then

      If blnWhere = False Then
        consultaSQL.AppendLine("WHERE    ")

        blnWhere = True

      Else
        consultaSQL.AppendLine("         And ")

      End If

      consultaSQL.AppendLine("FolhaDePagamentoFuncionario.Cd_PessoaUsuaria=@CdPessoaUsuaria")

    End If

    If CdVale <> 0 Then

      If blnWhere = False Then
        consultaSQL.AppendLine("WHERE    ")

        blnWhere = True

      Else
        consultaSQL.AppendLine("         And ")

      End If

      consultaSQL.AppendLine("FolhaDePagamentoFuncionario.Cd_Vale=@CdVale")

    End If
    If NoContasAPagar <> 0 Then

      If blnWhere = False Then
        consultaSQL.AppendLine("WHERE    ")

        blnWhere = True

      Else
        consultaSQL.AppendLine("         And ")

      End If

      consultaSQL.AppendLine("FolhaDePagamentoFuncionario.No_ContasAPagar=@NoContasAPagar")

    End If
    ' VB's <> operator treats Nothing as equal to an empty string, so both a Nothing name and an
    ' empty name skip this filter.
    If NmFuncionario <> String.Empty Then
      If blnWhere = False Then
        consultaSQL.AppendLine("WHERE    ")

        blnWhere = True

      Else
        consultaSQL.AppendLine("         And ")

      End If

      ' No wildcards are added here. The caller's @NmFuncionario value must already contain any %
      ' or _ it wants, or the LIKE behaves as an exact match.
      consultaSQL.AppendLine("Pessoa.Nm_Pessoa Like @NmFuncionario")
    End If

    Return consultaSQL.ToString

  End Function

  ''' <summary>
  ''' Single-row lookup by the composite key. Each key argument that is non-zero adds a condition,
  ''' so passing all three narrows the result to at most one row. The ByRef arguments are only read.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdFolhaDePagamento As Integer, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As String

    Dim consultaSQL As New StringBuilder

    consultaSQL.AppendLine("SELECT ")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Cd_PessoaUsuaria,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Cd_FolhaDePagamento,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Cd_Funcionario,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Cd_Vale,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Ic_Sincronizado,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.No_ContasAPagar,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Vl_ContaRecebida,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Vl_Descontos,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Vl_Salario,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Vl_Saldo,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Cd_TipoDocumentoDespesa,")
    consultaSQL.AppendLine("       TipoDocumentoDespesa.Nm_TipoDocumentoDespesa,")
    consultaSQL.AppendLine("       FolhaDePagamento.Ds_FolhaDePagamento,")
    consultaSQL.AppendLine("       Pessoa.Nm_Pessoa,")
    consultaSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    consultaSQL.AppendLine("FROM   FolhaDePagamentoFuncionario")
    consultaSQL.AppendLine("       INNER JOIN FolhaDePagamento On FolhaDePagamento.Cd_PessoaUsuaria  = FolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
    consultaSQL.AppendLine("                                   And FolhaDePagamento.Cd_FolhaDePagamento = FolhaDePagamentoFuncionario.Cd_FolhaDePagamento")
    consultaSQL.AppendLine("       LEFT JOIN TipoDocumentoDespesa On TipoDocumentoDespesa.Cd_TipoDocumentoDespesa  = FolhaDePagamentoFuncionario.Cd_TipoDocumentoDespesa ")
    consultaSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa  = FolhaDePagamentoFuncionario.Cd_Funcionario")

    Dim blnWhere As Boolean

    ' Passing zero for a key part drops that condition, so the text then matches every row sharing
    ' the remaining key parts.
    If CdFolhaDePagamento <> 0 Then

      If blnWhere = False Then
        consultaSQL.AppendLine("WHERE    ")

        blnWhere = True

      Else
        consultaSQL.AppendLine("         And ")

      End If

      consultaSQL.AppendLine("FolhaDePagamentoFuncionario.Cd_FolhaDePagamento=@CdFolhaDePagamento")

    End If

    If CdFuncionario <> 0 Then

      If blnWhere = False Then
        consultaSQL.AppendLine("WHERE    ")

        blnWhere = True

      Else
        consultaSQL.AppendLine("         And ")

      End If

      consultaSQL.AppendLine("FolhaDePagamentoFuncionario.Cd_Funcionario=@CdFuncionario")

    End If

    If CdPessoaUsuaria <> 0 Then

      If blnWhere = False Then
        consultaSQL.AppendLine("WHERE    ")

        blnWhere = True

      Else
        consultaSQL.AppendLine("         And ")

      End If

      consultaSQL.AppendLine("FolhaDePagamentoFuncionario.Cd_PessoaUsuaria=@CdPessoaUsuaria")

    End If

    Return consultaSQL.ToString

  End Function

  ''' <summary>
  ''' Existence check text. It uses the same joins and the same key filters as _obterSQLSelect, so a
  ''' row counts as existing only when its FolhaDePagamento and Pessoa matches are also present.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef CdFolhaDePagamento As Integer, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As String

    Dim consultaSQL As New StringBuilder

    consultaSQL.AppendLine("SELECT ")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Cd_PessoaUsuaria,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Cd_FolhaDePagamento,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Cd_Funcionario,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Cd_Vale,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Ic_Sincronizado,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.No_ContasAPagar,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Vl_ContaRecebida,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Vl_Descontos,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Vl_Salario,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Vl_Saldo,")
    consultaSQL.AppendLine("       FolhaDePagamentoFuncionario.Cd_TipoDocumentoDespesa,")
    consultaSQL.AppendLine("       FolhaDePagamento.Ds_FolhaDePagamento,")
    consultaSQL.AppendLine("       FolhaDePagamento.Ds_FolhaDePagamento,")
    consultaSQL.AppendLine("       Pessoa.Nm_Pessoa,")
    consultaSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    consultaSQL.AppendLine("FROM   FolhaDePagamentoFuncionario")
    consultaSQL.AppendLine("       INNER JOIN FolhaDePagamento On FolhaDePagamento.Cd_PessoaUsuaria  = FolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
    consultaSQL.AppendLine("                                   And FolhaDePagamento.Cd_FolhaDePagamento = FolhaDePagamentoFuncionario.Cd_FolhaDePagamento")
    consultaSQL.AppendLine("       LEFT JOIN TipoDocumentoDespesa On TipoDocumentoDespesa.Cd_TipoDocumentoDespesa  = FolhaDePagamentoFuncionario.Cd_TipoDocumentoDespesa ")
    consultaSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa  = FolhaDePagamentoFuncionario.Cd_Funcionario")

    Dim blnWhere As Boolean

    If CdFolhaDePagamento <> 0 Then

      If blnWhere = False Then
        consultaSQL.AppendLine("WHERE    ")

        blnWhere = True

      Else
        consultaSQL.AppendLine("         And ")

      End If

      consultaSQL.AppendLine("FolhaDePagamentoFuncionario.Cd_FolhaDePagamento=@CdFolhaDePagamento")

    End If

    If CdFuncionario <> 0 Then

      If blnWhere = False Then
        consultaSQL.AppendLine("WHERE    ")

        blnWhere = True

      Else
        consultaSQL.AppendLine("         And ")

      End If

      consultaSQL.AppendLine("FolhaDePagamentoFuncionario.Cd_Funcionario=@CdFuncionario")

    End If

    If CdPessoaUsuaria <> 0 Then

      If blnWhere = False Then
        consultaSQL.AppendLine("WHERE    ")

        blnWhere = True

      Else
        consultaSQL.AppendLine("         And ")

      End If

      consultaSQL.AppendLine("FolhaDePagamentoFuncionario.Cd_PessoaUsuaria=@CdPessoaUsuaria")

    End If

    Return consultaSQL.ToString

  End Function

  ''' <summary>
  ''' Returns only BINARY_CHECKSUM(*). It keeps exactly the same joins as _obterSQLSelect, so for
  ''' the same key it yields the same value as that query's No_CheckSum column. Changing the joins
  ''' here without changing them there would make the two values stop matching.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdFolhaDePagamento As Integer, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As String

    Dim consultaSQL As New StringBuilder

    consultaSQL.AppendLine("SELECT ")
    consultaSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    consultaSQL.AppendLine("FROM   FolhaDePagamentoFuncionario")
    consultaSQL.AppendLine("       INNER JOIN FolhaDePagamento On FolhaDePagamento.Cd_PessoaUsuaria  = FolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
    consultaSQL.AppendLine("                                   And FolhaDePagamento.Cd_FolhaDePagamento = FolhaDePagamentoFuncionario.Cd_FolhaDePagamento")
    consultaSQL.AppendLine("       LEFT JOIN TipoDocumentoDespesa On TipoDocumentoDespesa.Cd_TipoDocumentoDespesa  = FolhaDePagamentoFuncionario.Cd_TipoDocumentoDespesa ")
    consultaSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa  = FolhaDePagamentoFuncionario.Cd_Funcionario ")

    Dim blnWhere As Boolean

    If CdFolhaDePagamento <> 0 Then

      If blnWhere = False Then
        consultaSQL.AppendLine("WHERE    ")

        blnWhere = True

      Else
        consultaSQL.AppendLine("         And ")

      End If

      consultaSQL.AppendLine("FolhaDePagamentoFuncionario.Cd_FolhaDePagamento=@CdFolhaDePagamento")

    End If

    If CdFuncionario <> 0 Then

      If blnWhere = False Then
        consultaSQL.AppendLine("WHERE    ")

        blnWhere = True

      Else
        consultaSQL.AppendLine("         And ")

      End If

      consultaSQL.AppendLine("FolhaDePagamentoFuncionario.Cd_Funcionario=@CdFuncionario")

    End If

    If CdPessoaUsuaria <> 0 Then

      If blnWhere = False Then
        consultaSQL.AppendLine("WHERE    ")

        blnWhere = True

      Else
        consultaSQL.AppendLine("         And ")

      End If

      consultaSQL.AppendLine("FolhaDePagamentoFuncionario.Cd_PessoaUsuaria=@CdPessoaUsuaria")

    End If

    Return consultaSQL.ToString

  End Function

#End Region

#Region "SQL Select Insert"

  Friend Shared Function _consultarSQLInsert() As String

    Dim consultaSQL As New StringBuilder

    consultaSQL.AppendLine("INSERT INTO FolhaDePagamentoFuncionario")
    consultaSQL.AppendLine("           (Cd_FolhaDePagamento")
    consultaSQL.AppendLine("           ,Cd_Funcionario")
    consultaSQL.AppendLine("           ,Cd_PessoaUsuaria")
    consultaSQL.AppendLine("           ,Cd_Vale")
    consultaSQL.AppendLine("           ,Ic_Sincronizado")
    consultaSQL.AppendLine("           ,No_ContasAPagar")
    consultaSQL.AppendLine("           ,Vl_ContaRecebida")
    consultaSQL.AppendLine("           ,Vl_Descontos")
    consultaSQL.AppendLine("           ,Vl_Salario")
    consultaSQL.AppendLine("           ,Vl_Saldo")
    consultaSQL.AppendLine("           ,Cd_TipoDocumentoDespesa)")
    consultaSQL.AppendLine("VALUES")
    consultaSQL.AppendLine("           (@Cd_FolhaDePagamento")
    consultaSQL.AppendLine("           ,@Cd_Funcionario")
    consultaSQL.AppendLine("           ,@Cd_PessoaUsuaria")
    consultaSQL.AppendLine("           ,@Cd_Vale")
    consultaSQL.AppendLine("           ,@Ic_Sincronizado")
    consultaSQL.AppendLine("           ,@No_ContasAPagar")
    consultaSQL.AppendLine("           ,@Vl_ContaRecebida")
    consultaSQL.AppendLine("           ,@Vl_Descontos")
    consultaSQL.AppendLine("           ,@Vl_Salario")
    consultaSQL.AppendLine("           ,@Vl_Saldo")
    consultaSQL.AppendLine("           ,@Cd_TipoDocumentoDespesa)")

    Return consultaSQL.ToString

  End Function

#End Region

#Region "SQL Select Update"

  ''' <summary>
  ''' Updates every non-key column of one row. The three key columns are not in the SET list, so
  ''' they cannot be changed through this text.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String

    Dim consultaSQL As New StringBuilder

    consultaSQL.AppendLine("Update FolhaDePagamentoFuncionario")
    consultaSQL.AppendLine("SET    Cd_Vale = @Cd_Vale")
    consultaSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
    consultaSQL.AppendLine("      ,No_ContasAPagar = @No_ContasAPagar")
    consultaSQL.AppendLine("      ,Vl_ContaRecebida = @Vl_ContaRecebida")
    consultaSQL.AppendLine("      ,Vl_Descontos = @Vl_Descontos")
    consultaSQL.AppendLine("      ,Vl_Salario = @Vl_Salario")
    consultaSQL.AppendLine("      ,Vl_Saldo = @Vl_Saldo")
    consultaSQL.AppendLine("      ,Cd_TipoDocumentoDespesa =@Cd_TipoDocumentoDespesa")
    ' All three key parts are required here. A parameter left unset or wrong simply matches no row
    ' rather than raising an error.
    consultaSQL.AppendLine("WHERE  Cd_FolhaDePagamento = @Cd_FolhaDePagamento")
    consultaSQL.AppendLine("       And Cd_Funcionario = @Cd_Funcionario")
    consultaSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

    Return consultaSQL.ToString

  End Function

#End Region

#Region "SQL Select Delete"

  ''' <summary>
  ''' Deletes at most the one row matching the full composite key, with the same underscore
  ''' placeholders as the update.
  ''' </summary>
  Friend Shared Function _consultarSQLDelete() As String

    Dim consultaSQL As New StringBuilder

    consultaSQL.AppendLine("DELETE ")
    consultaSQL.AppendLine("FROM   FolhaDePagamentoFuncionario")
    consultaSQL.AppendLine("WHERE  Cd_FolhaDePagamento = @Cd_FolhaDePagamento")
    consultaSQL.AppendLine("       And Cd_Funcionario = @Cd_Funcionario")
    consultaSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

    Return consultaSQL.ToString

  End Function

#End Region

#Region "SQL UpDate Check Sum Paf"

  Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

    Dim consultaSQL As New StringBuilder

    consultaSQL.AppendLine("Update FolhaDePagamentoFuncionario")
    consultaSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
    consultaSQL.AppendLine("      ,No_ContasAPagar")
    consultaSQL.AppendLine("      ,Vl_ContaRecebida")
    consultaSQL.AppendLine("      ,Vl_Descontos")
    consultaSQL.AppendLine("      ,Vl_Salario")
    consultaSQL.AppendLine("      ,Vl_Saldo")
    ' The WHERE clause targets a single row through the same three-part key as the update and
    ' delete texts.
    consultaSQL.AppendLine("WHERE  Cd_FolhaDePagamento = @Cd_FolhaDePagamento")
    consultaSQL.AppendLine("       And Cd_Funcionario = @Cd_Funcionario")
    consultaSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

    Return consultaSQL.ToString

  End Function

  ''' <summary>
  ''' Stores the table's current row count as No_CheckSum in the CheckSumTabela row named
  ''' 'FolhaDePagamentoFuncionario'. If that row does not exist, nothing is updated.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

    Dim consultaSQL As New StringBuilder

    consultaSQL.AppendLine("UPDATE CheckSumTabela")
    consultaSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM FolhaDePagamentoFuncionario)")
    consultaSQL.AppendLine("WHERE  Nm_Tabela = 'FolhaDePagamentoFuncionario'")

    Return consultaSQL.ToString

  End Function

#End Region

#Region "SQL Select Valida Check Sum"

  ''' <summary>
  ''' Returns the current row count minus the stored count. For example, 13 rows against a stored 12
  ''' gives 1, and 0 means no net row change since the count was last written by
  ''' _selectUpDateCheckSumDeTabelaPAFSQL.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

    Dim consultaSQL As New StringBuilder

    ' If CheckSumTabela has no row for this table, the subquery yields NULL and so does
    ' Qt_DiferencaCheckSum.
    consultaSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
    consultaSQL.AppendLine("                             FROM   CheckSumTabela")
    consultaSQL.AppendLine("                            WHERE  Nm_Tabela = 'FolhaDePagamentoFuncionario') As Qt_DiferencaCheckSum")
    consultaSQL.AppendLine("FROM   FolhaDePagamentoFuncionario")


    Return consultaSQL.ToString

  End Function

  ''' <summary>
  ''' Recomputes a checksum for one row from a fixed string literal and five value columns, then
  ''' subtracts it from the stored No_ChecksumPAF. Zero means the stored and recomputed values
  ''' agree. Key columns, Cd_Vale and Cd_TipoDocumentoDespesa are not in the checksum, so changes to
  ''' them do not alter the result.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

    Dim consultaSQL As New StringBuilder

    consultaSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
    consultaSQL.AppendLine("      ,No_ContasAPagar")
    consultaSQL.AppendLine("      ,Vl_ContaRecebida")
    consultaSQL.AppendLine("      ,Vl_Descontos")
    consultaSQL.AppendLine("      ,Vl_Salario")
    consultaSQL.AppendLine("      ,Vl_Saldo)")
    consultaSQL.AppendLine("FROM   FolhaDePagamentoFuncionario")
    consultaSQL.AppendLine("WHERE  Cd_FolhaDePagamento = @Cd_FolhaDePagamento")
    consultaSQL.AppendLine("       And Cd_Funcionario = @Cd_Funcionario")
    consultaSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

    Return consultaSQL.ToString

  End Function

#End Region

#Region "SQL Retirar Vale Ou Conta A Pagar da folhaDePagamento"

  ''' <summary>
  ''' Clears a reference from every payroll row that points to the given voucher or payable number;
  ''' all matching rows are updated, not just one.
  ''' </summary>
  Friend Shared Function _retirarValeOuContaAPagarDaFolhaDePagamentoFuncionarioSQLSelect(CdPessoaUsuaria As Integer, Optional CdVale As Integer = 0, Optional NoContasAPagar As Integer = 0)
    Dim consultaSQL As New StringBuilder

    consultaSQL.AppendLine("UpDate FolhaDePagamentoFuncionario")
    ' CdVale is checked first. If both CdVale and NoContasAPagar are positive, only Cd_Vale is
    ' cleared, and only @CdVale is needed as a parameter.
    If CdVale > 0 Then
      consultaSQL.AppendLine("Set   Cd_Vale = NULL")
      consultaSQL.AppendLine("Where FolhaDePagamentoFuncionario.Cd_Vale = @CdVale")
    ElseIf NoContasAPagar > 0 Then
      consultaSQL.AppendLine("Set   No_ContasAPagar = NULL")
      consultaSQL.AppendLine("Where FolhaDePagamentoFuncionario.No_ContasAPagar = @NoContasAPagar")
    End If

    ' If neither argument is positive, the returned text contains only the UPDATE line, with no
    ' SET or WHERE.
    Return consultaSQL.ToString
  End Function

#End Region

End Class
