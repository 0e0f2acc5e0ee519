' Builds the SQL Server statement texts that read, insert, update and delete rows of the
' RecebimentoPorLanCcBancaria table, whose rows are identified by Cd_PessoaUsuaria,
' No_LanCcBancaria and No_Recebimento. Each shared function only returns a string, so the caller
' must open the connection, bind the named parameters and execute. The filtered selects use names
' such as @CdPessoaUsuaria, while the key-based statements use @Cd_PessoaUsuaria. Paired
' statements keep a per-row checksum in No_CheckSumPAF and a row count in CheckSumTabela. The
' validation queries return zero only while those stored values still match the data.
Imports BriviLio.Valor.Comum

Class RecebimentoPorLanCcBancariaDALSQL
 
#Region "Identificador"

	Friend Shared Function _consultarSQLSelectIdentificador() As String
		Dim Sql As New Text.StringBuilder

		Return Sql.ToString
	End Function

#End Region

#Region "Consultar"

    Friend Shared Function _consultarSQLSelect( _
   Optional ByVal CdPessoaUsuaria As Int32 = 0 _
   , Optional ByVal NoLanCcBancaria As Int32 = 0 _
   , Optional ByVal NoRecebimento As Int32 = 0 _
  ) As String
        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       RecebimentoPorLanCcBancaria.Cd_PessoaUsuaria,")
        Sql.AppendLine("       RecebimentoPorLanCcBancaria.Ic_Sincronizado,")
        Sql.AppendLine("       RecebimentoPorLanCcBancaria.No_LanCcBancaria,")
        Sql.AppendLine("       RecebimentoPorLanCcBancaria.No_Recebimento,")
        ' BINARY_CHECKSUM(*) hashes every column of the row, so comparing No_CheckSum from two
        ' reads shows whether the row changed in between, although different contents can still
        ' give the same value.
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   RecebimentoPorLanCcBancaria")
        ' indWhere starts False, so the first emitted filter is preceded by WHERE and every later
        ' one by And. Example: the arguments (0, 5, 7) skip the first block and yield a WHERE on
        ' No_LanCcBancaria followed by And on No_Recebimento.
        Dim indWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcBancaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoLanCcBancaria <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcBancaria.No_LanCcBancaria=@NoLanCcBancaria")
        End If
        If NoRecebimento <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcBancaria.No_Recebimento=@NoRecebimento")
        End If

        Return Sql.ToString
    End Function

#End Region

#Region "Obter"

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect. Although all three arguments are required, a
    ''' 0 still drops its filter, and the ByRef arguments are only read, never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect( _
   ByRef CdPessoaUsuaria As Int32 _
   ,ByRef NoLanCcBancaria As Int32 _
   ,ByRef NoRecebimento As Int32 _
  ) As String
        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       RecebimentoPorLanCcBancaria.Cd_PessoaUsuaria,")
        Sql.AppendLine("       RecebimentoPorLanCcBancaria.Ic_Sincronizado,")
        Sql.AppendLine("       RecebimentoPorLanCcBancaria.No_LanCcBancaria,")
        Sql.AppendLine("       RecebimentoPorLanCcBancaria.No_Recebimento,")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   RecebimentoPorLanCcBancaria")
        Dim indWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcBancaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoLanCcBancaria <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcBancaria.No_LanCcBancaria=@NoLanCcBancaria")
        End If
        If NoRecebimento <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcBancaria.No_Recebimento=@NoRecebimento")
        End If

        Return Sql.ToString
    End Function

#End Region

#Region "Existe"

    ''' <summary>
    ''' Applies the same filter rules as the other selects but returns only the stored columns,
    ''' without No_CheckSum.
    ''' </summary>
    Friend Shared Function _existeSQLSelect( _
   ByRef CdPessoaUsuaria As Int32 _
   , ByRef NoLanCcBancaria As Int32 _
   , ByRef NoRecebimento As Int32 _
  ) As String
        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       RecebimentoPorLanCcBancaria.Cd_PessoaUsuaria,")
        Sql.AppendLine("       RecebimentoPorLanCcBancaria.Ic_Sincronizado,")
        Sql.AppendLine("       RecebimentoPorLanCcBancaria.No_LanCcBancaria,")
        Sql.AppendLine("       RecebimentoPorLanCcBancaria.No_Recebimento")
        Sql.AppendLine("FROM   RecebimentoPorLanCcBancaria")
        Dim indWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcBancaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoLanCcBancaria <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcBancaria.No_LanCcBancaria=@NoLanCcBancaria")
        End If
        If NoRecebimento <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcBancaria.No_Recebimento=@NoRecebimento")
        End If

        Return Sql.ToString
    End Function

#End Region

#Region "ObterNoCheckSum"

    ''' <summary>
    ''' Returns only the No_CheckSum column for each matching row, for comparison with a value read
    ''' earlier through _consultarSQLSelect or _obterSQLSelect.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect( _
   ByRef CdPessoaUsuaria As Int32 _
   , ByRef NoLanCcBancaria As Int32 _
   , ByRef NoRecebimento As Int32 _
  ) As String
        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   RecebimentoPorLanCcBancaria")
        Dim indWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcBancaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoLanCcBancaria <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcBancaria.No_LanCcBancaria=@NoLanCcBancaria")
        End If
        If NoRecebimento <> 0 Then
            If Not indWhere Then
                Sql.AppendLine("WHERE    ")
                indWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("RecebimentoPorLanCcBancaria.No_Recebimento=@NoRecebimento")
        End If

        Return Sql.ToString
    End Function

#End Region

#Region "Inserir"
    ''' <summary>
    ''' The parameter names here carry underscores, unlike those of the select builders.
    ''' No_CheckSumPAF is not set and the count in CheckSumTabela is not refreshed, so both checksum
    ''' update statements below must run afterwards for validation to return zero.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("INSERT INTO RecebimentoPorLanCcBancaria")
        Sql.AppendLine("           (Cd_PessoaUsuaria")
        Sql.AppendLine("           ,Ic_Sincronizado")
        Sql.AppendLine("           ,No_LanCcBancaria")
        Sql.AppendLine("           ,No_Recebimento)")
        Sql.AppendLine("VALUES")
        Sql.AppendLine("           (@Cd_PessoaUsuaria")
        Sql.AppendLine("           ,@Ic_Sincronizado")
        Sql.AppendLine("           ,@No_LanCcBancaria")
        Sql.AppendLine("           ,@No_Recebimento)")

        Return Sql.ToString
    End Function

#End Region

#Region "Alterar"

    ''' <summary>
    ''' Only Ic_Sincronizado changes, and the three key columns just locate the row. If no row
    ''' matches the key, zero rows are affected without error. Ic_Sincronizado feeds No_CheckSumPAF,
    ''' so the record checksum must be refreshed after this update or its validation can differ from
    ''' zero.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("Update RecebimentoPorLanCcBancaria")
        Sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Sql.AppendLine("       And No_LanCcBancaria = @No_LanCcBancaria")
        Sql.AppendLine("       And No_Recebimento = @No_Recebimento")

        Return Sql.ToString
    End Function

#End Region

#Region "Excluir"

	''' <summary>
	''' Removes the row that matches all three key columns. If a row was removed, the count stored
	''' in CheckSumTabela stays one higher than the real count until the table checksum update runs.
	''' </summary>
	Friend Shared Function _consultarSQLDelete() As String
		Dim Sql As New Text.StringBuilder

		Sql.AppendLine("DELETE ")
		Sql.AppendLine("FROM   RecebimentoPorLanCcBancaria")
		Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		Sql.AppendLine("       And No_LanCcBancaria = @No_LanCcBancaria")
		Sql.AppendLine("       And No_Recebimento = @No_Recebimento")

		Return Sql.ToString
	End Function

#End Region

#Region "UpDate CheckSum De PAF"
	Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
		Dim Sql As New Text.StringBuilder

		Sql.AppendLine("Update RecebimentoPorLanCcBancaria")
        ' Mixes a fixed string literal with Ic_Sincronizado.
        ' _selectValidarCheckSumDeRegistroPAFSQL recomputes the identical expression, so the
        ' literal and the column list must stay the same in both places.
        Sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado)")
		Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		Sql.AppendLine("       And No_LanCcBancaria = @No_LanCcBancaria")
		Sql.AppendLine("       And No_Recebimento = @No_Recebimento")

		Return Sql.ToString
	End Function

    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("UPDATE CheckSumTabela")
        ' The stored table value is simply the row count, written into the CheckSumTabela row
        ' named after this table. If that row does not exist, nothing is updated.
        Sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM RecebimentoPorLanCcBancaria)")
        Sql.AppendLine("WHERE  Nm_Tabela = 'RecebimentoPorLanCcBancaria'")

        Return Sql.ToString
    End Function

#End Region

#Region "Valida CheckSum Da Tabela PAF"
	Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
		Dim Sql As New Text.StringBuilder

        ' Current count minus stored count: with 12 rows and a stored 12 the result is 0, one
        ' unrecorded insert gives 1, and one unrecorded delete gives -1. With no CheckSumTabela
        ' row the subquery yields NULL, and so does the difference.
        Sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
		Sql.AppendLine("                             FROM   CheckSumTabela")
		Sql.AppendLine("                            WHERE  Nm_Tabela = 'RecebimentoPorLanCcBancaria') As Qt_DiferencaCheckSum")
		Sql.AppendLine("FROM   RecebimentoPorLanCcBancaria")

		Return Sql.ToString
	End Function

	Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
		Dim Sql As New Text.StringBuilder

        ' Stored minus recomputed value for the keyed row: 0 while Ic_Sincronizado is unchanged
        ' since the last refresh, barring a collision. The result is non-zero otherwise, NULL when
        ' No_CheckSumPAF is NULL, and there is no row at all when the key matches nothing.
        Sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado)")
		Sql.AppendLine("FROM   RecebimentoPorLanCcBancaria")
		Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		Sql.AppendLine("       And No_LanCcBancaria = @No_LanCcBancaria")
		Sql.AppendLine("       And No_Recebimento = @No_Recebimento")

		Return Sql.ToString
	End Function

#End Region

End Class
