' Builds SQL Server command text for the Tanque table and its integrity checks. Each shared
' function only returns a string, and the caller creates the command and binds the parameters it
' names. The read builders add one WHERE condition for each filter that differs from its no-filter
' value, and join the conditions with And. The write commands find rows by Cd_PessoaUsuaria and
' No_Tanque and use underscored parameter names such as @Cd_PessoaUsuaria, while the filter
' queries use names such as @CdPessoaUsuaria. The integrity commands work in pairs: one stores a
' per-row checksum in No_ChecksumPAF or a row count in CheckSumTabela, and a matching query
' returns the difference from a freshly computed value, where zero means they agree.
Imports System.Text

''' <summary>
''' Comandos SQL para o acesso da tabela TANQUE
''' </summary>
Friend Class TanqueDALSQL

	''' <summary>
	''' SQL para consultar as informações da Tanque pela chave primária
	''' </summary>
	''' <remarks></remarks>
	Friend Shared Function _consultarSQLSelectIdentificador() As String
		Dim strSQL As New StringBuilder()
		'
		Return strSQL.ToString()
	End Function


	''' <summary>
	''' Gera o código SQL para consultar os dados de TANQUE
	''' </summary>
	''' <returns>String com o código SQL</returns>
	''' <remarks></remarks>
	Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0,
												Optional ByVal NoTanque As Byte = 0,
												Optional ByVal CdProduto As Integer = 0,
												Optional ByVal IcAtivo As Integer = -1) As String
		' The INNER JOIN leaves out any tank whose product code has no Produto row for the same
		' user. BINARY_CHECKSUM(*) is taken over the joined row, so a change to any of its columns
		' normally changes No_CheckSum.
		Dim strSQL As New StringBuilder()
		'
		strSQL.AppendLine("SELECT ")
		strSQL.AppendLine("       Tanque.Cd_PessoaUsuaria,")
		strSQL.AppendLine("       Tanque.No_Tanque,")
		strSQL.AppendLine("       Tanque.Cd_Produto,")
		strSQL.AppendLine("       Tanque.Cd_SisTubulacao,")
		strSQL.AppendLine("       Tanque.Ic_Ativo,")
		strSQL.AppendLine("       Tanque.Ic_Sincronizado,")
		strSQL.AppendLine("       Tanque.No_ChecksumPAF,")
		strSQL.AppendLine("       Tanque.Qt_Capacidade,")
		strSQL.AppendLine("       Tanque.Qt_Estoque,")
		strSQL.AppendLine("       Tanque.Tp_MedidaTanque,")
		strSQL.AppendLine("       Produto.Nm_Produto,")
		strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		strSQL.AppendLine("FROM   Tanque")
		strSQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = Tanque.Cd_PessoaUsuaria")
		strSQL.AppendLine("                          And Produto.Cd_Produto = Tanque.Cd_Produto")
		' 
		Dim bolWhere As Boolean
		'
		If CdPessoaUsuaria <> 0 Then
			' bolWhere starts False, so the first active filter writes WHERE and every later one
			' writes And, each on its own line. Example: CdPessoaUsuaria 5, NoTanque 0, CdProduto
			' 12 and IcAtivo -1 give WHERE Tanque.Cd_PessoaUsuaria=@CdPessoaUsuaria And
			' Tanque.Cd_Produto=@CdProduto, and the caller must then bind exactly those two
			' parameters.
			If Not bolWhere Then
				strSQL.AppendLine("WHERE    ")
				bolWhere = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("Tanque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		' NoTanque is a Byte, so tank numbers 1 to 255 can be filtered, and 0 means no filter.
		If NoTanque <> 0 Then
			If Not bolWhere Then
				strSQL.AppendLine("WHERE    ")
				bolWhere = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("Tanque.No_Tanque=@NoTanque")
		End If
        If CdProduto <> 0 Then
            If Not bolWhere Then
                strSQL.AppendLine("WHERE    ")
                bolWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Tanque.Cd_Produto=@CdProduto")
        End If
        ' IcAtivo uses -1 as its no-filter value so that 0 can be matched as a real value. With
        ' every argument left at its default, no WHERE is written and all tanks that have a
        ' matching product are returned.
        If IcAtivo <> -1 Then
            If Not bolWhere Then
                strSQL.AppendLine("WHERE    ")
                bolWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Tanque.Ic_Ativo=@IcAtivo")
        End If
        Return strSQL.ToString()
	End Function

	''' <summary>
	''' Comando SQL para consultar os dados de TANQUE
	''' </summary>
	''' <returns>String com o comando SQL</returns>
	''' <remarks></remarks>
	Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoTanque As Byte) As String
		' Uses the same columns, join and filter rules as _consultarSQLSelect, limited to user and
		' tank number. The ByRef arguments are only read. When both are set, the conditions cover
		' the two columns that the update and delete commands use as their key; when either is 0,
		' that condition is dropped and more rows can match.
		Dim strSQL As New StringBuilder()
		'
		strSQL.AppendLine("SELECT ")
		strSQL.AppendLine("       Tanque.Cd_PessoaUsuaria,")
		strSQL.AppendLine("       Tanque.No_Tanque,")
		strSQL.AppendLine("       Tanque.Cd_Produto,")
		strSQL.AppendLine("       Tanque.Cd_SisTubulacao,")
		strSQL.AppendLine("       Tanque.Ic_Ativo,")
		strSQL.AppendLine("       Tanque.Ic_Sincronizado,")
		strSQL.AppendLine("       Tanque.No_ChecksumPAF,")
		strSQL.AppendLine("       Tanque.Qt_Capacidade,")
		strSQL.AppendLine("       Tanque.Qt_Estoque,")
		strSQL.AppendLine("       Tanque.Tp_MedidaTanque,")
		strSQL.AppendLine("       Produto.Nm_Produto,")
		strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		strSQL.AppendLine("FROM   Tanque")
		strSQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = Tanque.Cd_PessoaUsuaria")
		strSQL.AppendLine("                         And Produto.Cd_Produto = Tanque.Cd_Produto")
		'
		Dim bolWhere As Boolean
		'
		If CdPessoaUsuaria <> 0 Then
			If Not bolWhere Then
				strSQL.AppendLine("WHERE    ")
				bolWhere = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("Tanque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If NoTanque <> 0 Then
			If Not bolWhere Then
				strSQL.AppendLine("WHERE    ")
				bolWhere = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("Tanque.No_Tanque=@NoTanque")
		End If
		' 
		Return strSQL.ToString()
	End Function

	''' <summary>
	''' Comando SQL para consultar os dados de TANQUE
	''' </summary>
	''' <returns>String com o comando SQL</returns>
	''' <remarks></remarks>
	Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoTanque As Byte) As String
		' Reads Tanque alone, with no join to Produto and no checksum column, so a row comes back
		' whenever the tank exists, even if its product row is missing.
		Dim strSQL As New StringBuilder()
		'
		strSQL.AppendLine("SELECT ")
		strSQL.AppendLine("       Tanque.Cd_PessoaUsuaria,")
		strSQL.AppendLine("       Tanque.Cd_Produto,")
		strSQL.AppendLine("       Tanque.Cd_SisTubulacao,")
		strSQL.AppendLine("       Tanque.Ic_Ativo,")
		strSQL.AppendLine("       Tanque.Ic_Sincronizado,")
		strSQL.AppendLine("       Tanque.No_ChecksumPAF,")
		strSQL.AppendLine("       Tanque.No_Tanque,")
		strSQL.AppendLine("       Tanque.Qt_Capacidade,")
		strSQL.AppendLine("       Tanque.Qt_Estoque,")
		strSQL.AppendLine("       Tanque.Tp_MedidaTanque")
		strSQL.AppendLine("FROM   Tanque")
		'
		Dim bolWhere As Boolean
		'
		If CdPessoaUsuaria <> 0 Then
			If Not bolWhere Then
				strSQL.AppendLine("WHERE    ")
				bolWhere = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("Tanque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If
		If NoTanque <> 0 Then
			If Not bolWhere Then
				strSQL.AppendLine("WHERE    ")
				bolWhere = True
			Else
				strSQL.AppendLine("         And ")
			End If
			strSQL.AppendLine("Tanque.No_Tanque=@NoTanque")
		End If
		' 
		Return strSQL.ToString()
	End Function

    ''' <summary>
    ''' Comando SQL para obter o no Checksun de TANQUE
    ''' </summary>
    ''' <returns>String com o comando SQL</returns>
    ''' <remarks></remarks>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer,
													 ByRef NoTanque As Byte) As String
        ' Returns only the BINARY_CHECKSUM(*) expression over the same join and filters as
        ' _obterSQLSelect. For an unchanged row, its value therefore equals the No_CheckSum read
        ' earlier, and a different value signals that the tank or its product row changed in
        ' between.
        Dim strSQL As New StringBuilder()
        '
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   Tanque")
        strSQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = Tanque.Cd_PessoaUsuaria")
        strSQL.AppendLine("                         And Produto.Cd_Produto = Tanque.Cd_Produto")
        '
        Dim bolWhere As Boolean
        '
        If CdPessoaUsuaria <> 0 Then
            If Not bolWhere Then
                strSQL.AppendLine("WHERE    ")
                bolWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Tanque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoTanque <> 0 Then
            If Not bolWhere Then
                strSQL.AppendLine("WHERE    ")
                bolWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Tanque.No_Tanque=@NoTanque")
        End If
        ' 
        Return strSQL.ToString()
    End Function


    ''' <summary>
    ''' Gera o código SQL para inserir os dados de TANQUE
    ''' </summary>
    ''' <returns>String com o código SQL</returns>
    ''' <remarks></remarks>
    Friend Shared Function _consultarSQLInsert() As String
		' The column list and the VALUES list follow the same order, and each column has a
		' parameter with the same name plus @. No_ChecksumPAF is supplied by the caller here;
		' _selectUpDateCheckSumDeRegistroPAFSQL can reset it from the stored columns afterwards.
		Dim strSQL As New StringBuilder()
		'
		strSQL.AppendLine("INSERT INTO Tanque")
		strSQL.AppendLine("           (Cd_PessoaUsuaria")
		strSQL.AppendLine("           ,Cd_Produto")
		strSQL.AppendLine("           ,Cd_SisTubulacao")
		strSQL.AppendLine("           ,Ic_Ativo")
		strSQL.AppendLine("           ,Ic_Sincronizado")
		strSQL.AppendLine("           ,No_ChecksumPAF")
		strSQL.AppendLine("           ,No_Tanque")
		strSQL.AppendLine("           ,Qt_Capacidade")
		strSQL.AppendLine("           ,Qt_Estoque")
		strSQL.AppendLine("           ,Tp_MedidaTanque)")
		strSQL.AppendLine("VALUES")
		strSQL.AppendLine("           (@Cd_PessoaUsuaria")
		strSQL.AppendLine("           ,@Cd_Produto")
		strSQL.AppendLine("           ,@Cd_SisTubulacao")
		strSQL.AppendLine("           ,@Ic_Ativo")
		strSQL.AppendLine("           ,@Ic_Sincronizado")
		strSQL.AppendLine("           ,@No_ChecksumPAF")
		strSQL.AppendLine("           ,@No_Tanque")
		strSQL.AppendLine("           ,@Qt_Capacidade")
		strSQL.AppendLine("           ,@Qt_Estoque")
		strSQL.AppendLine("           ,@Tp_MedidaTanque)")
		Return strSQL.ToString
	End Function

	''' <summary>
	''' Gera o código SQL para atualizar os dados de TANQUE
	''' </summary>
	''' <returns>String com o código SQL</returns>
	''' <remarks></remarks>
	Friend Shared Function _consultarSQLUpdate() As String
		' Rewrites every non-key column of the tank found by Cd_PessoaUsuaria and No_Tanque, and
		' leaves those two columns unchanged. Cd_Produto and Cd_SisTubulacao feed the per-row
		' checksum, so if either changes, the record validation reports a difference unless
		' @No_ChecksumPAF carries the matching value or the record checksum update runs
		' afterwards.
		Dim strSQL As New StringBuilder()
		'
		strSQL.AppendLine("Update Tanque")
		strSQL.AppendLine("SET    Cd_Produto = @Cd_Produto")
		strSQL.AppendLine("      ,Cd_SisTubulacao = @Cd_SisTubulacao")
		strSQL.AppendLine("      ,Ic_Ativo = @Ic_Ativo")
		strSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
		strSQL.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
		strSQL.AppendLine("      ,Qt_Capacidade = @Qt_Capacidade")
		strSQL.AppendLine("      ,Qt_Estoque = @Qt_Estoque")
		strSQL.AppendLine("      ,Tp_MedidaTanque = @Tp_MedidaTanque")
		strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		strSQL.AppendLine("       And No_Tanque = @No_Tanque")
		Return strSQL.ToString
	End Function

	''' <summary>
	''' Gera o código SQL para apagar os dados de TANQUE
	''' </summary>
	''' <returns>String com o código SQL</returns>
	''' <remarks></remarks>
	Friend Shared Function _consultarSQLDelete() As String
		' Deletes the tanks that match both key columns. The stored row count in CheckSumTabela
		' keeps its old value until _selectUpDateCheckSumDeTabelaPAFSQL runs again.
		Dim strSQL As New StringBuilder()
		'
		strSQL.AppendLine("DELETE ")
		strSQL.AppendLine("FROM   Tanque")
		strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		strSQL.AppendLine("       And No_Tanque = @No_Tanque")
		' 
		Return strSQL.ToString
	End Function

	''' <summary>
	''' Update CheckSum
	''' </summary>
	''' <returns>String com o código SQL</returns>
	''' <remarks></remarks>
	Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
		' Recomputes No_CheckSumPAF from a fixed leading string plus Cd_PessoaUsuaria, Cd_Produto,
		' Cd_SisTubulacao and No_Tanque. Later edits to stock, capacity, active flag or measure
		' type therefore keep it valid, while a new product or pipe system makes it stale.
		Dim strSQL As New StringBuilder()
		'
		strSQL.AppendLine("Update Tanque")
		strSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_PessoaUsuaria,Cd_Produto,Cd_SisTubulacao,No_Tanque)")
		strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		strSQL.AppendLine("       And No_Tanque = @No_Tanque")
		'
		Return strSQL.ToString
	End Function

	''' <summary>
	''' Update CheckSum
	''' </summary>
	''' <returns>String com o código SQL</returns>
	''' <remarks></remarks>
	Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
		' Stores the number of Tanque rows with a non-null Cd_Produto in the CheckSumTabela row
		' named Tanque; if that row does not exist, nothing is updated. Running it after inserts
		' and deletes keeps the table validation comparing against the current count.
		Dim strSQL As New StringBuilder()
		'
		strSQL.AppendLine("UPDATE CheckSumTabela")
		strSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(Cd_Produto),0) ")
		strSQL.AppendLine("                      FROM Tanque)")
		strSQL.AppendLine("WHERE  Nm_Tabela = 'Tanque'")
		'
		Return strSQL.ToString
	End Function

	''' <summary>
	''' Validar CheckSum
	''' </summary>
	''' <returns>String com o código SQL</returns>
	''' <remarks></remarks>
	Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
		' Returns one row holding the current Tanque row count minus the stored count, both taken
		' as absolute values; IsNull turns a missing CheckSumTabela row into 0. Example: 8 tanks
		' against a stored 8 give 0, and 9 tanks against a stored 8 give 1. The stored count comes
		' from Count(Cd_Produto), so the two counts line up when every tank has a non-null
		' Cd_Produto.
		Dim strSQL As New StringBuilder()
		'
		strSQL.AppendLine("SELECT ABS(IsNull(Count(*),0)) - ABS(IsNull((SELECT CheckSumTabela.No_CheckSum")
		strSQL.AppendLine("                                             FROM   CheckSumTabela")
		strSQL.AppendLine("                                             WHERE  Nm_Tabela = 'Tanque'),0)) As Qt_DiferencaCheckSum")
		strSQL.AppendLine("FROM Tanque")
		'
		Return strSQL.ToString
	End Function

	''' <summary>
	''' Validar CheckSum
	''' </summary>
	''' <returns>String com o código SQL</returns>
	''' <remarks></remarks>
	Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
		' Compares the stored No_ChecksumPAF, with NULL read as 0, against the value
		' _selectUpDateCheckSumDeRegistroPAFSQL would write now. A result of 0 means they match in
		' magnitude, and no row comes back when the key finds no tank.
		Dim strSQL As New StringBuilder()
		'
		strSQL.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca',Cd_PessoaUsuaria,Cd_Produto,Cd_SisTubulacao,No_Tanque)) As Qt_DiferencaCheckSum")
		strSQL.AppendLine("FROM   Tanque")
		strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		strSQL.AppendLine("       And No_Tanque = @No_Tanque")
		'
		Return strSQL.ToString
	End Function

	''' <summary>
	''' Gera o código SQL para consultar a medida em litros
	''' </summary>
	''' <returns>String com o código SQL</returns>
	''' <remarks></remarks>
	Friend Shared Function _obterMedidaReguaSQL() As String
		' Finds the Qt_Litros for a reading in centimetres. It keeps the MedidaTanque rows for the
		' tank's Tp_MedidaTanque that are at or below @QtCentimetro, and TOP 1 with the descending
		' sort picks the highest of them. Example: entries at 10, 20 and 30 with a reading of 25
		' return the 20 row; a reading below the smallest entry returns no row.
		Dim strSQL As New StringBuilder()
		'
		strSQL.AppendLine("Select TOP 1")
		strSQL.AppendLine("       MedidaTanque.Qt_Litros")
		strSQL.AppendLine("From   Tanque")
		strSQL.AppendLine("       INNER Join MedidaTanque ON MedidaTanque.Tp_MedidaTanque = Tanque.Tp_MedidaTanque")
		strSQL.AppendLine("WHERE  Tanque.Cd_PessoaUsuaria = @CdPessoaUsuaria")
		strSQL.AppendLine("       And Tanque.No_Tanque = @NoTanque")
		strSQL.AppendLine("       And MedidaTanque.Qt_Centimetros <= @QtCentimetro")
		strSQL.AppendLine("ORDER BY MedidaTanque.Qt_Centimetros Desc")
		'
		Return strSQL.ToString()
	End Function


	''' <summary>
	''' Retorna os tanques ligados ao sistema de tubulação informado via parâmetro
	''' </summary>
	''' <returns>String com o código SQL</returns>
	''' <remarks></remarks>
	Friend Shared Function _tanquesLigadosAoSistemaDeTubulacaoSQL() As String
		' Lists one user's tanks attached to one pipe system, ordered by tank number. There is no
		' join or checksum column, and both parameters are always part of the condition. The final
		' AppendLine only adds a line break.
		Dim strSQL As New StringBuilder()
		'
		strSQL.AppendLine("SELECT ")
		strSQL.AppendLine("        Tanque.Cd_PessoaUsuaria,")
		strSQL.AppendLine("        Tanque.No_Tanque,")
		strSQL.AppendLine("        Tanque.Cd_Produto,")
		strSQL.AppendLine("        Tanque.Cd_SisTubulacao,")
		strSQL.AppendLine("        Tanque.Ic_Ativo,")
		strSQL.AppendLine("        Tanque.Qt_Capacidade,")
		strSQL.AppendLine("        Tanque.Qt_Estoque,")
		strSQL.AppendLine("        Tanque.Tp_MedidaTanque")
		strSQL.AppendLine("FROM    Tanque")
		strSQL.AppendLine("WHERE   Cd_PessoaUsuaria = @CdPessoaUsuaria")
		strSQL.AppendLine("         And Cd_SisTubulacao = @CdSisTubulacao")
		strSQL.AppendLine("ORDER BY Tanque.No_Tanque")
		strSQL.AppendLine("")
		'
		Return strSQL.ToString()
	End Function

End Class
