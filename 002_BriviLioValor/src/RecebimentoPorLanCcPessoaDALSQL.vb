' Builds the SQL Server statement texts for the RecebimentoPorLanCcPessoa table, whose rows are
' identified by five columns: Cd_Pessoa, Cd_PessoaUsuaria, Dt_Lancamento, No_LancamentoCcPessoa
' and No_Recebimento. The functions only return strings; the caller opens the connection, binds
' the named parameters and executes. The filtered selects add one equality condition per argument
' that differs from its empty value, while insert, update, delete and the checksum statements
' always match on the whole key. A per-row value in No_CheckSumPAF and a row count in
' CheckSumTabela each have a query returning the difference between stored and current values.
Imports BriviLio.Valor.Comum

Class RecebimentoPorLanCcPessoaDALSQL
 
#Region "Identificador"

	Friend Shared Function _consultarSQLSelectIdentificador() As String
		Dim Sql As New Text.StringBuilder

		Return Sql.ToString
	End Function

#End Region

#Region "Consultar"

    Friend Shared Function _consultarSQLSelect( _
   Optional ByVal CdPessoa As Int32 = 0 _
   , Optional ByVal CdPessoaUsuaria As Int32 = 0 _
   , Optional ByVal DtLancamento As DateTime = #12:00:00 AM# _
   , Optional ByVal NoLancamentoCcPessoa As Int32 = 0 _
   , Optional ByVal NoRecebimento As Int32 = 0 _
  ) As String
        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       RecebimentoPorLanCcPessoa.Cd_Pessoa,")
        Sql.AppendLine("       RecebimentoPorLanCcPessoa.Cd_PessoaUsuaria,")
        Sql.AppendLine("       RecebimentoPorLanCcPessoa.Dt_Lancamento,")
        Sql.AppendLine("       RecebimentoPorLanCcPessoa.Ic_Sincronizado,")
        Sql.AppendLine("       RecebimentoPorLanCcPessoa.No_LancamentoCcPessoa,")
        Sql.AppendLine("       RecebimentoPorLanCcPessoa.No_Recebimento,")
        ' BINARY_CHECKSUM(*) covers every column of the row, including No_CheckSumPAF, so
        ' refreshing the record checksum also changes this value. Equal values across two reads
        ' suggest, but do not prove, an unchanged row.
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   RecebimentoPorLanCcPessoa")
        ' indWhere starts False, so the first emitted condition gets WHERE and every later one
        ' gets And. Example: (0, 0, a date, 0, 9) skips three blocks and yields WHERE on
        ' Dt_Lancamento And on No_Recebimento, with @DtLancamento and @NoRecebimento to bind.
        Dim indWhere As Boolean
        If CdPessoa <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcPessoa.Cd_Pessoa=@CdPessoa")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcPessoa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' The date is compared for exact equality, time included, so a stored Dt_Lancamento
        ' carrying a time of day only matches a parameter with that same time. A row whose stored
        ' date is exactly the default value cannot be filtered for, because that argument drops
        ' the condition.
        If DtLancamento <> #12:00:00 AM# Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcPessoa.Dt_Lancamento=@DtLancamento")
        End If
        If NoLancamentoCcPessoa <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcPessoa.No_LancamentoCcPessoa=@NoLancamentoCcPessoa")
        End If
        If NoRecebimento <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcPessoa.No_Recebimento=@NoRecebimento")
        End If

        Return Sql.ToString
    End Function

#End Region

#Region "Obter"

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect. The arguments are required and passed ByRef
    ''' but are only read, and a 0 or the default date still removes the matching filter.
    ''' </summary>
    Friend Shared Function _obterSQLSelect( _
   ByRef CdPessoa As Int32 _
   ,ByRef CdPessoaUsuaria As Int32 _
   ,ByRef DtLancamento As DateTime _
   ,ByRef NoLancamentoCcPessoa As Int32 _
   ,ByRef NoRecebimento As Int32 _
  ) As String
        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       RecebimentoPorLanCcPessoa.Cd_Pessoa,")
        Sql.AppendLine("       RecebimentoPorLanCcPessoa.Cd_PessoaUsuaria,")
        Sql.AppendLine("       RecebimentoPorLanCcPessoa.Dt_Lancamento,")
        Sql.AppendLine("       RecebimentoPorLanCcPessoa.Ic_Sincronizado,")
        Sql.AppendLine("       RecebimentoPorLanCcPessoa.No_LancamentoCcPessoa,")
        Sql.AppendLine("       RecebimentoPorLanCcPessoa.No_Recebimento,")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   RecebimentoPorLanCcPessoa")
        Dim indWhere As Boolean
        If CdPessoa <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcPessoa.Cd_Pessoa=@CdPessoa")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcPessoa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtLancamento <> #12:00:00 AM# Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcPessoa.Dt_Lancamento=@DtLancamento")
        End If
        If NoLancamentoCcPessoa <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcPessoa.No_LancamentoCcPessoa=@NoLancamentoCcPessoa")
        End If
        If NoRecebimento <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcPessoa.No_Recebimento=@NoRecebimento")
        End If

        Return Sql.ToString
    End Function

#End Region

#Region "Existe"

    ''' <summary>
    ''' Lists Cd_PessoaUsuaria before Cd_Pessoa, unlike the other selects, and has no No_CheckSum
    ''' column, so code reading this result by ordinal position must use this order.
    ''' </summary>
    Friend Shared Function _existeSQLSelect( _
   ByRef CdPessoa As Int32 _
   , ByRef CdPessoaUsuaria As Int32 _
   , ByRef DtLancamento As DateTime _
   , ByRef NoLancamentoCcPessoa As Int32 _
   , ByRef NoRecebimento As Int32 _
  ) As String
        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       RecebimentoPorLanCcPessoa.Cd_PessoaUsuaria,")
        Sql.AppendLine("       RecebimentoPorLanCcPessoa.Cd_Pessoa,")
        Sql.AppendLine("       RecebimentoPorLanCcPessoa.Dt_Lancamento,")
        Sql.AppendLine("       RecebimentoPorLanCcPessoa.Ic_Sincronizado,")
        Sql.AppendLine("       RecebimentoPorLanCcPessoa.No_LancamentoCcPessoa,")
        Sql.AppendLine("       RecebimentoPorLanCcPessoa.No_Recebimento")
        Sql.AppendLine("FROM   RecebimentoPorLanCcPessoa")
        Dim indWhere As Boolean
        If CdPessoa <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcPessoa.Cd_Pessoa=@CdPessoa")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcPessoa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtLancamento <> #12:00:00 AM# Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcPessoa.Dt_Lancamento=@DtLancamento")
        End If
        If NoLancamentoCcPessoa <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcPessoa.No_LancamentoCcPessoa=@NoLancamentoCcPessoa")
        End If
        If NoRecebimento <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcPessoa.No_Recebimento=@NoRecebimento")
        End If

        Return Sql.ToString
    End Function

#End Region

#Region "ObterNoCheckSum"

    ''' <summary>
    ''' Returns only No_CheckSum for each matching row, so it can be compared cheaply with a value
    ''' read earlier through _consultarSQLSelect or _obterSQLSelect.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect( _
   ByRef CdPessoa As Int32 _
   , ByRef CdPessoaUsuaria As Int32 _
   , ByRef DtLancamento As DateTime _
   , ByRef NoLancamentoCcPessoa As Int32 _
   , ByRef NoRecebimento As Int32 _
  ) As String
        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   RecebimentoPorLanCcPessoa")
        Dim indWhere As Boolean
        If CdPessoa <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcPessoa.Cd_Pessoa=@CdPessoa")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcPessoa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtLancamento <> #12:00:00 AM# Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcPessoa.Dt_Lancamento=@DtLancamento")
        End If
        If NoLancamentoCcPessoa <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcPessoa.No_LancamentoCcPessoa=@NoLancamentoCcPessoa")
        End If
        If NoRecebimento <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcPessoa.No_Recebimento=@NoRecebimento")
        End If

        Return Sql.ToString
    End Function

#End Region

#Region "Inserir"
    Friend Shared Function _consultarSQLInsert() As String
        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("INSERT INTO RecebimentoPorLanCcPessoa")
        Sql.AppendLine("           (Cd_Pessoa")
        Sql.AppendLine("           ,Cd_PessoaUsuaria")
        Sql.AppendLine("           ,Dt_Lancamento")
        Sql.AppendLine("           ,Ic_Sincronizado")
        Sql.AppendLine("           ,No_LancamentoCcPessoa")
        Sql.AppendLine("           ,No_Recebimento)")
        Sql.AppendLine("VALUES")
        Sql.AppendLine("           (@Cd_Pessoa")
        Sql.AppendLine("           ,@Cd_PessoaUsuaria")
        Sql.AppendLine("           ,@Dt_Lancamento")
        Sql.AppendLine("           ,@Ic_Sincronizado")
        Sql.AppendLine("           ,@No_LancamentoCcPessoa")
        Sql.AppendLine("           ,@No_Recebimento)")

        Return Sql.ToString
    End Function

#End Region

#Region "Alterar"

    ''' <summary>
    ''' Only Ic_Sincronizado changes, and the row is found by all five key columns, with the date
    ''' matched exactly. If no row matches, zero rows are affected without error. Because
    ''' Ic_Sincronizado feeds No_CheckSumPAF, the record checksum has to be refreshed after this
    ''' update.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("Update RecebimentoPorLanCcPessoa")
        Sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        Sql.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")
        Sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Sql.AppendLine("       And Dt_Lancamento = @Dt_Lancamento")
        Sql.AppendLine("       And No_LancamentoCcPessoa = @No_LancamentoCcPessoa")
        Sql.AppendLine("       And No_Recebimento = @No_Recebimento")

        Return Sql.ToString
    End Function

#End Region

#Region "Excluir"

	''' <summary>
	''' Deletes the row matching the full five-column key. If a row was removed, the count stored in
	''' CheckSumTabela stays one higher than the real count until
	''' _selectUpDateCheckSumDeTabelaPAFSQL runs.
	''' </summary>
	Friend Shared Function _consultarSQLDelete() As String
		Dim Sql As New Text.StringBuilder

		Sql.AppendLine("DELETE ")
		Sql.AppendLine("FROM   RecebimentoPorLanCcPessoa")
		Sql.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")
		Sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		Sql.AppendLine("       And Dt_Lancamento = @Dt_Lancamento")
		Sql.AppendLine("       And No_LancamentoCcPessoa = @No_LancamentoCcPessoa")
		Sql.AppendLine("       And No_Recebimento = @No_Recebimento")

		Return Sql.ToString
	End Function

#End Region

#Region "UpDate CheckSum De PAF"
	''' <summary>
	''' Stores in No_CheckSumPAF a checksum of a fixed string literal combined with Ic_Sincronizado
	''' for the keyed row. The validation query below recomputes the same expression, so both texts
	''' must keep the identical literal and column list. Changes to other columns do not affect this
	''' value.
	''' </summary>
	Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
		Dim Sql As New Text.StringBuilder

		Sql.AppendLine("Update RecebimentoPorLanCcPessoa")
        Sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado)")
		Sql.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")
		Sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		Sql.AppendLine("       And Dt_Lancamento = @Dt_Lancamento")
		Sql.AppendLine("       And No_LancamentoCcPessoa = @No_LancamentoCcPessoa")
		Sql.AppendLine("       And No_Recebimento = @No_Recebimento")

		Return Sql.ToString
	End Function

    ''' <summary>
    ''' The table value is just the current row count, written to the CheckSumTabela row whose
    ''' Nm_Tabela is this table's name. If no such row exists, zero rows are updated and validation
    ''' later sees NULL.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("UPDATE CheckSumTabela")
        Sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM RecebimentoPorLanCcPessoa)")
        Sql.AppendLine("WHERE  Nm_Tabela = 'RecebimentoPorLanCcPessoa'")

        Return Sql.ToString
    End Function

#End Region

#Region "Valida CheckSum Da Tabela PAF"
	Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
		Dim Sql As New Text.StringBuilder

        ' Current count minus stored count: 40 rows against a stored 40 gives 0, two unrecorded
        ' inserts give 2, and one unrecorded delete gives -1. If the CheckSumTabela row is
        ' missing, the subquery returns NULL and the difference is NULL.
        Sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
		Sql.AppendLine("                             FROM   CheckSumTabela")
		Sql.AppendLine("                            WHERE  Nm_Tabela = 'RecebimentoPorLanCcPessoa') As Qt_DiferencaCheckSum")
		Sql.AppendLine("FROM   RecebimentoPorLanCcPessoa")

		Return Sql.ToString
	End Function

	Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
		Dim Sql As New Text.StringBuilder

        ' Stored minus recomputed value for the row matching all five key columns. The result is 0
        ' while Ic_Sincronizado is unchanged since the last refresh, barring a checksum collision,
        ' and non-zero after a change made without refreshing. It is NULL when No_CheckSumPAF was
        ' never set, and there is no result row when the key matches nothing.
        Sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado)")
		Sql.AppendLine("FROM   RecebimentoPorLanCcPessoa")
		Sql.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")
		Sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		Sql.AppendLine("       And Dt_Lancamento = @Dt_Lancamento")
		Sql.AppendLine("       And No_LancamentoCcPessoa = @No_LancamentoCcPessoa")
		Sql.AppendLine("       And No_Recebimento = @No_Recebimento")

		Return Sql.ToString
	End Function

#End Region

End Class
