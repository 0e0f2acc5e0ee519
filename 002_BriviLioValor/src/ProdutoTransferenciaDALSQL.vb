' Builds the SQL Server command text for the ProdutoTransferencia table, whose rows are keyed by
' the three codes Cd_PessoaUsuaria, Cd_ProdutoBaixa and Cd_ProdutoEntrada. The select builders
' share one pattern: a fixed column list, then an optional WHERE in which each nonzero code adds
' one equality, joined with And. Insert, update and delete take no arguments and always match on
' all three codes through underscore-named parameters. The PAF group stores a per-row checksum and
' a table-wide row count, and each validate query compares live data against the value its
' matching update query stored. None of the functions open a connection; callers execute the
' returned text and bind its parameters.
Imports BriviLio.Valor.Comum
Imports System.Text
Imports System.Data.Common

''' <summary>
''' Holds only shared functions that return strings and keeps no fields, so no state carries between
''' calls and they can be used in any order.
''' </summary>
Friend Class ProdutoTransferenciaDALSQL
#Region "_consultarSQLSelectIdentificador"
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql = New StringBuilder
        Return sql.ToString
    End Function
#End Region


#Region "Select"

#Region "_consultarSQLSelect"
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = 0, Optional CdProdutoBaixa As Integer = 0, Optional CdProdutoEntrada As Integer = 0) As String
        Dim sql = New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ProdutoTransferencia.Cd_PessoaUsuaria,")
        sql.AppendLine("       ProdutoTransferencia.Cd_ProdutoBaixa,")
        sql.AppendLine("       ProdutoTransferencia.Cd_ProdutoEntrada,")
        sql.AppendLine("       ProdutoTransferencia.Ic_Sincronizado,")
        sql.AppendLine("       ProdutoTransferencia.Ic_TransferenciaAutomatica,")
        sql.AppendLine("       ProdutoTransferencia.Qt_FatorMultiplicacao,")
        ' BINARY_CHECKSUM(*) is computed over every column of the table row, including ones not
        ' listed here, giving No_CheckSum as one integer that can be compared with a later read of
        ' the same row.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ProdutoTransferencia")
        ' Where records whether the WHERE keyword has been written: the first active filter writes
        ' it and each later one writes And instead, so the text stays valid for any combination of
        ' codes.
        Dim Where As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Filter parameters are named without underscores (@CdPessoaUsuaria), unlike the
            ' @Cd_PessoaUsuaria names used by the insert, update, delete and PAF statements, so
            ' the names to bind depend on which text is run.
            sql.AppendLine("ProdutoTransferencia.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProdutoBaixa <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProdutoTransferencia.Cd_ProdutoBaixa=@CdProdutoBaixa")
        End If
        If CdProdutoEntrada <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProdutoTransferencia.Cd_ProdutoEntrada=@CdProdutoEntrada")
        End If
        Return sql.ToString
    End Function
#End Region

#Region "_obterSQLSelect"
    ''' <summary>
    ''' Same text and filter rules as _consultarSQLSelect. The codes are passed ByRef but only read,
    ''' never assigned, so the caller's variables are unchanged. A zero code drops its condition, so
    ''' a partial key can return several rows.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoBaixa As Integer, ByRef CdProdutoEntrada As Integer) As String
        Dim sql = New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ProdutoTransferencia.Cd_PessoaUsuaria,")
        sql.AppendLine("       ProdutoTransferencia.Cd_ProdutoBaixa,")
        sql.AppendLine("       ProdutoTransferencia.Cd_ProdutoEntrada,")
        sql.AppendLine("       ProdutoTransferencia.Ic_Sincronizado,")
        sql.AppendLine("       ProdutoTransferencia.Ic_TransferenciaAutomatica,")
        sql.AppendLine("       ProdutoTransferencia.Qt_FatorMultiplicacao,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ProdutoTransferencia")
        Dim Where As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProdutoTransferencia.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProdutoBaixa <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProdutoTransferencia.Cd_ProdutoBaixa=@CdProdutoBaixa")
        End If
        If CdProdutoEntrada <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProdutoTransferencia.Cd_ProdutoEntrada=@CdProdutoEntrada")
        End If
        Return sql.ToString
    End Function
#End Region

#Region "_existeSQLSelect"
    ''' <summary>
    ''' Lists the same six stored columns as the other selects but without No_CheckSum; the filter
    ''' rules, including zero meaning no condition, are the same.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoBaixa As Integer, ByRef CdProdutoEntrada As Integer) As String
        Dim sql = New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ProdutoTransferencia.Cd_PessoaUsuaria,")
        sql.AppendLine("       ProdutoTransferencia.Cd_ProdutoBaixa,")
        sql.AppendLine("       ProdutoTransferencia.Cd_ProdutoEntrada,")
        sql.AppendLine("       ProdutoTransferencia.Ic_Sincronizado,")
        sql.AppendLine("       ProdutoTransferencia.Ic_TransferenciaAutomatica,")
        sql.AppendLine("       ProdutoTransferencia.Qt_FatorMultiplicacao")
        sql.AppendLine("FROM   ProdutoTransferencia")
        Dim Where As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProdutoTransferencia.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProdutoBaixa <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProdutoTransferencia.Cd_ProdutoBaixa=@CdProdutoBaixa")
        End If
        If CdProdutoEntrada <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProdutoTransferencia.Cd_ProdutoEntrada=@CdProdutoEntrada")
        End If
        Return sql.ToString
    End Function
#End Region

#Region "_obterNoCheckSumSQLSelect"
    ''' <summary>
    ''' Returns only the No_CheckSum column for each matching row, the same figure the full selects
    ''' report, so it can be compared without reading the other columns.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoBaixa As Integer, ByRef CdProdutoEntrada As Integer) As String
        Dim sql = New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ProdutoTransferencia")
        Dim Where As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProdutoTransferencia.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProdutoBaixa <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProdutoTransferencia.Cd_ProdutoBaixa=@CdProdutoBaixa")
        End If
        If CdProdutoEntrada <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ProdutoTransferencia.Cd_ProdutoEntrada=@CdProdutoEntrada")
        End If
        Return sql.ToString
    End Function
#End Region
#End Region

#Region "Insert"

#Region "_consultarSQLInsert"
    ''' <summary>
    ''' Writes every column, including all three codes, so the caller supplies the full key.
    ''' No_CheckSumPAF is not set here and stays at the table's default until
    ''' _selectUpDateCheckSumDeRegistroPAFSQL runs for the row.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql = New StringBuilder
        sql.AppendLine("INSERT INTO ProdutoTransferencia")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_ProdutoBaixa")
        sql.AppendLine("           ,Cd_ProdutoEntrada")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Ic_TransferenciaAutomatica")
        sql.AppendLine("           ,Qt_FatorMultiplicacao)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_ProdutoBaixa")
        sql.AppendLine("           ,@Cd_ProdutoEntrada")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Ic_TransferenciaAutomatica")
        sql.AppendLine("           ,@Qt_FatorMultiplicacao)")
        Return sql.ToString
    End Function
#End Region

#End Region

#Region "Update"

#Region "_consultarSQLUpdate"
    ''' <summary>
    ''' Only the three non-key columns change; the codes appear solely in the WHERE, so this text
    ''' cannot change a row's key. No_CheckSumPAF is not recalculated here.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql = New StringBuilder
        sql.AppendLine("Update ProdutoTransferencia")
        sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Ic_TransferenciaAutomatica = @Ic_TransferenciaAutomatica")
        sql.AppendLine("      ,Qt_FatorMultiplicacao = @Qt_FatorMultiplicacao")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_ProdutoBaixa = @Cd_ProdutoBaixa")
        sql.AppendLine("       And Cd_ProdutoEntrada = @Cd_ProdutoEntrada")
        Return sql.ToString
    End Function
#End Region

#End Region

#Region "Delete"
#Region "_consultarSQLDelete"
    ''' <summary>
    ''' Deletes by the full three-code key. There is no zero-means-any rule here, so all three
    ''' parameters must be bound.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql = New StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ProdutoTransferencia")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_ProdutoBaixa = @Cd_ProdutoBaixa")
        sql.AppendLine("       And Cd_ProdutoEntrada = @Cd_ProdutoEntrada")
        Return sql.ToString
    End Function
#End Region
#End Region

#Region "FuncoesdoPAF "
#Region "_selectUpDateCheckSumDeRegistroPAFSQL"
    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM of a fixed literal together with Ic_Sincronizado,
    ''' Ic_TransferenciaAutomatica and Qt_FatorMultiplicacao for the keyed row. The key codes are
    ''' not part of the checksum input. The same literal and column order appear in
    ''' _selectValidarCheckSumDeRegistroPAFSQL, and if either list is edited alone, later
    ''' validations return a nonzero difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql = New StringBuilder
        sql.AppendLine("Update ProdutoTransferencia")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        sql.AppendLine("      ,Ic_TransferenciaAutomatica")
        sql.AppendLine("      ,Qt_FatorMultiplicacao)")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_ProdutoBaixa = @Cd_ProdutoBaixa")
        sql.AppendLine("       And Cd_ProdutoEntrada = @Cd_ProdutoEntrada")
        Return sql.ToString
    End Function
#End Region

#Region "_selectUpDateCheckSumDeTabelaPAFSQL"
    ''' <summary>
    ''' Records the current row count of ProdutoTransferencia, not a checksum of its contents, in
    ''' the CheckSumTabela row named for this table. If that row does not exist, the UPDATE affects
    ''' nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql = New StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ProdutoTransferencia)")
        sql.AppendLine("WHERE  Nm_Tabela = 'ProdutoTransferencia'")
        Return sql.ToString
    End Function
#End Region

#Region "_selectValidarCheckSumDeTabelaPAFSQL"
    ''' <summary>
    ''' Returns the live row count minus the count stored by _selectUpDateCheckSumDeTabelaPAFSQL:
    ''' stored 10 with 12 rows now gives 2, and stored 10 with 9 rows gives -1. If CheckSumTabela
    ''' has no row for this table, the subquery is NULL, so Qt_DiferencaCheckSum is NULL rather than
    ''' a number.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql = New StringBuilder
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'ProdutoTransferencia') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   ProdutoTransferencia")
        Return sql.ToString
    End Function
#End Region
#Region "_selectValidarCheckSumDeRegistroPAFSQL"
    ''' <summary>
    ''' Recomputes the expression written by _selectUpDateCheckSumDeRegistroPAFSQL and subtracts it
    ''' from the stored No_ChecksumPAF. An unchanged row yields 0, and an edit to the three non-key
    ''' columns since the last store normally yields a nonzero value. A NULL No_ChecksumPAF gives
    ''' NULL. The result column has no name, so it is read by position.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql = New StringBuilder
        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        sql.AppendLine("      ,Ic_TransferenciaAutomatica")
        sql.AppendLine("      ,Qt_FatorMultiplicacao)")
        sql.AppendLine("FROM   ProdutoTransferencia")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_ProdutoBaixa = @Cd_ProdutoBaixa")
        sql.AppendLine("       And Cd_ProdutoEntrada = @Cd_ProdutoEntrada")
        Return sql.ToString
    End Function
#End Region
#End Region


End Class
