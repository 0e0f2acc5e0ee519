' Persists rows keyed by the integer contCOO in SQL Server and serves them through the privately
' implemented members of IMFDLeiturasX_ReducoesZDAL. Every operation takes its SQL text from
' MFDLeiturasX_ReducoesZDALSQL, builds a SqlCommand on the connection held by the BancoDeDados
' argument, binds parameters by name and runs it. Inserts and updates first get a command from a
' builder routine that declares all 43 parameters with no values, then copy each property of a
' MFDLeiturasX_ReducoesZBO into them, turning empty values into DBNull. Queries return a live data
' reader, a scalar or a Boolean. SQL errors come back as ExecuteSqlException, with a message built
' from the command and the error.
Imports BriviLio.Valor.Comum
Imports System.Data.SqlClient
''' <summary>
''' No state is kept between calls: each member makes a fresh command on the caller's connection.
''' That connection must already be open, and it must be a SqlConnection, because each command casts
''' it with CType and any other DbConnection throws InvalidCastException.
''' </summary>
Public Class MFDLeiturasX_ReducoesZDALSqlServer
    Implements IMFDLeiturasX_ReducoesZDAL

#Region "Implementações"


    ''' <summary>
    ''' Runs the select from _consultarSQLSelect and hands back the open SqlDataReader as a
    ''' DbDataReader. The caller owns the reader and must close it. While the reader is open the
    ''' connection cannot run another command unless multiple active result sets are enabled, so
    ''' close it before calling _incluir or _existe on the same connection. contCOO defaults to 0,
    ''' which binds no key.
    ''' </summary>
    Private Function [_consultar](ByRef BDados As BancoDeDados, Optional ByVal contCOO As Integer = 0) As System.Data.Common.DbDataReader Implements IMFDLeiturasX_ReducoesZDAL._consultar
        Dim strSQL = MFDLeiturasX_ReducoesZDALSQL._consultarSQLSelect(contCOO)

        Dim comando As New System.Data.SqlClient.SqlCommand(strSQL, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        ' A key of 0 adds no @contCOO parameter, so the text built for 0 on the line above must
        ' not name @contCOO; otherwise SQL Server rejects it as an undeclared variable and the
        ' call ends in ExecuteSqlException. Example: contCOO = 152 binds @contCOO as Int 152,
        ' while contCOO = 0 runs the statement with no parameters at all.
        If Not contCOO = 0 Then
            With comando
                .Parameters.Add("@contCOO", Data.SqlDbType.Int)
                .Parameters("@contCOO").Value = contCOO
            End With
        End If
        Try
            Dim leitor As System.Data.SqlClient.SqlDataReader
            ' Only the sending of the statement is inside the Try. Errors raised later, while the
            ' caller reads rows, reach the caller unwrapped.
            leitor = comando.ExecuteReader
            Return leitor
        Catch ex As System.Data.SqlClient.SqlException
            ' Wraps the SQL Server error with a text made from the command and its parameter
            ' values, so the failing statement and the bound key show in the message. The original
            ' exception stays as the inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex_generico As Exception
            ' Any other exception, such as InvalidOperationException from a closed connection, is
            ' passed on without wrapping.
            Throw ex_generico
        End Try
    End Function

    ''' <summary>
    ''' Works like _consultar but uses _obterSQLSelect and takes the key as a required argument, and
    ''' it also returns an open reader that the caller must close. contCOO is ByRef but is never
    ''' written, so the caller's variable keeps its value. A key of 0 still skips the parameter, so
    ''' the same rule on the SQL text applies.
    ''' </summary>
    Private Function [_obter](ByRef BDados As BancoDeDados, ByRef contCOO As Integer) As System.Data.Common.DbDataReader Implements IMFDLeiturasX_ReducoesZDAL._obter
        Dim strSQL = MFDLeiturasX_ReducoesZDALSQL._obterSQLSelect(contCOO)
        Dim comando As New System.Data.SqlClient.SqlCommand(strSQL, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        If Not contCOO = 0 Then
            With comando
                .Parameters.Add("@contCOO", Data.SqlDbType.Int)
                .Parameters("@contCOO").Value = contCOO
            End With
        End If
        Try
            Dim leitor As System.Data.SqlClient.SqlDataReader
            leitor = comando.ExecuteReader
            Return leitor
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex_generico As Exception
            Throw ex_generico
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the BO. The command comes from _consultarComandoIncluir with every
    ''' parameter already declared, and the With block sets each one by name. The names here must
    ''' match the builder's exactly: the SqlParameterCollection indexer throws
    ''' IndexOutOfRangeException for an unknown name, before any SQL is sent.
    ''' </summary>
    Private Sub [_incluir](ByRef BDados As BancoDeDados, ByRef MFDLeiturasX_ReducoesZBO As MFDLeiturasX_ReducoesZBO) Implements IMFDLeiturasX_ReducoesZDAL._incluir
        Dim comando = _consultarComandoIncluir(BDados.Conexao)
        Dim objMFDLeiturasX_ReducoesZ = MFDLeiturasX_ReducoesZBO

        ' Most properties go through IsDBNull, which is True only when the value is DBNull.Value.
        ' Any other value is sent as it is.
        With objMFDLeiturasX_ReducoesZ
          If Not IsDBNull(.contCCFCBP) Then comando.Parameters("@contCCF_CBP").Value = .contCCFCBP Else comando.Parameters("@contCCF_CBP").Value = Convert.DBNull
          If Not IsDBNull(.contCDC) Then comando.Parameters("@contCDC").Value = .contCDC Else comando.Parameters("@contCDC").Value = Convert.DBNull
          If Not IsDBNull(.contCFCBPC) Then comando.Parameters("@contCFC_BPC").Value = .contCFCBPC Else comando.Parameters("@contCFC_BPC").Value = Convert.DBNull
          If Not IsDBNull(.contCFD) Then comando.Parameters("@contCFD").Value = .contCFD Else comando.Parameters("@contCFD").Value = Convert.DBNull
          ' The key is handled differently: a contCOO of 0 is written as NULL, not 0. A BO whose
          ' key was never set therefore inserts a NULL contCOO, or fails with ExecuteSqlException
          ' if the column does not allow NULL.
          If Not .contCOO = 0 Then comando.Parameters("@contCOO").Value = .contCOO Else comando.Parameters("@contCOO").Value = Convert.DBNull
          If Not IsDBNull(.contCRO) Then comando.Parameters("@contCRO").Value = .contCRO Else comando.Parameters("@contCRO").Value = Convert.DBNull
          If Not IsDBNull(.contCRZ) Then comando.Parameters("@contCRZ").Value = .contCRZ Else comando.Parameters("@contCRZ").Value = Convert.DBNull
          If Not IsDBNull(.contGNF) Then comando.Parameters("@contGNF").Value = .contGNF Else comando.Parameters("@contGNF").Value = Convert.DBNull
          If Not IsDBNull(.contGRG) Then comando.Parameters("@contGRG").Value = .contGRG Else comando.Parameters("@contGRG").Value = Convert.DBNull
          If Not IsDBNull(.contNFC) Then comando.Parameters("@contNFC").Value = .contNFC Else comando.Parameters("@contNFC").Value = Convert.DBNull
          ' Comparing with Nothing tests for the type's default value. For a Date property that is
          ' 1/1/0001, which lies outside the SQL Server datetime range, so an unset date is sent
          ' as NULL instead.
          If Not .DataReferencia = Nothing Then comando.Parameters("@DataReferencia").Value = .DataReferencia Else comando.Parameters("@DataReferencia").Value = Convert.DBNull
          If Not .HoraInicio = Nothing Then comando.Parameters("@HoraInicio").Value = .HoraInicio Else comando.Parameters("@HoraInicio").Value = Convert.DBNull
          If Not IsDBNull(.IcSincronizado) Then comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
          If Not IsDBNull(.indNCN) Then comando.Parameters("@indNCN").Value = .indNCN Else comando.Parameters("@indNCN").Value = Convert.DBNull
          ' mfdNumSerie is checked by reference, so an empty string is still sent as an empty
          ' VarChar; only Nothing becomes NULL.
          If Not .mfdNumSerie Is Nothing Then comando.Parameters("@mfdNumSerie").Value = .mfdNumSerie Else comando.Parameters("@mfdNumSerie").Value = Convert.DBNull
          If Not IsDBNull(.mfdRestante) Then comando.Parameters("@mfdRestante").Value = .mfdRestante Else comando.Parameters("@mfdRestante").Value = Convert.DBNull
          ' tempoEmitindoFiscal and tempoOperacional are declared as DateTime in the builder and
          ' follow the same default-value rule as the two dates above.
          If Not .tempoEmitindoFiscal = Nothing Then comando.Parameters("@tempoEmitindoFiscal").Value = .tempoEmitindoFiscal Else comando.Parameters("@tempoEmitindoFiscal").Value = Convert.DBNull
          If Not .tempoOperacional = Nothing Then comando.Parameters("@tempoOperacional").Value = .tempoOperacional Else comando.Parameters("@tempoOperacional").Value = Convert.DBNull
          If Not IsDBNull(.TipoImpressora) Then comando.Parameters("@TipoImpressora").Value = .TipoImpressora Else comando.Parameters("@TipoImpressora").Value = Convert.DBNull
          If Not IsDBNull(.totalAcresICMS) Then comando.Parameters("@totalAcresICMS").Value = .totalAcresICMS Else comando.Parameters("@totalAcresICMS").Value = Convert.DBNull
          If Not IsDBNull(.totalAcresISSQN) Then comando.Parameters("@totalAcresISSQN").Value = .totalAcresISSQN Else comando.Parameters("@totalAcresISSQN").Value = Convert.DBNull
          If Not IsDBNull(.totalAcresNF) Then comando.Parameters("@totalAcresNF").Value = .totalAcresNF Else comando.Parameters("@totalAcresNF").Value = Convert.DBNull
          If Not IsDBNull(.totalCancICMS) Then comando.Parameters("@totalCancICMS").Value = .totalCancICMS Else comando.Parameters("@totalCancICMS").Value = Convert.DBNull
          If Not IsDBNull(.totalCancISSQN) Then comando.Parameters("@totalCancISSQN").Value = .totalCancISSQN Else comando.Parameters("@totalCancISSQN").Value = Convert.DBNull
          If Not IsDBNull(.totalCancNF) Then comando.Parameters("@totalCancNF").Value = .totalCancNF Else comando.Parameters("@totalCancNF").Value = Convert.DBNull
          If Not IsDBNull(.totalDescICMS) Then comando.Parameters("@totalDescICMS").Value = .totalDescICMS Else comando.Parameters("@totalDescICMS").Value = Convert.DBNull
          If Not IsDBNull(.totalDescISSQN) Then comando.Parameters("@totalDescISSQN").Value = .totalDescISSQN Else comando.Parameters("@totalDescISSQN").Value = Convert.DBNull
          If Not IsDBNull(.totalDescNF) Then comando.Parameters("@totalDescNF").Value = .totalDescNF Else comando.Parameters("@totalDescNF").Value = Convert.DBNull
          If Not IsDBNull(.totalGT) Then comando.Parameters("@totalGT").Value = .totalGT Else comando.Parameters("@totalGT").Value = Convert.DBNull
          If Not IsDBNull(.totalImpostoICMS) Then comando.Parameters("@totalImpostoICMS").Value = .totalImpostoICMS Else comando.Parameters("@totalImpostoICMS").Value = Convert.DBNull
          If Not IsDBNull(.totalImpostoISSQN) Then comando.Parameters("@totalImpostoISSQN").Value = .totalImpostoISSQN Else comando.Parameters("@totalImpostoISSQN").Value = Convert.DBNull
          If Not IsDBNull(.totalIsencaoICMS) Then comando.Parameters("@totalIsencaoICMS").Value = .totalIsencaoICMS Else comando.Parameters("@totalIsencaoICMS").Value = Convert.DBNull
          If Not IsDBNull(.totalIsencaoISSQN) Then comando.Parameters("@totalIsencaoISSQN").Value = .totalIsencaoISSQN Else comando.Parameters("@totalIsencaoISSQN").Value = Convert.DBNull
          If Not IsDBNull(.totalISSQN) Then comando.Parameters("@totalISSQN").Value = .totalISSQN Else comando.Parameters("@totalISSQN").Value = Convert.DBNull
          If Not IsDBNull(.totalNaoIncidenciaICMS) Then comando.Parameters("@totalNaoIncidenciaICMS").Value = .totalNaoIncidenciaICMS Else comando.Parameters("@totalNaoIncidenciaICMS").Value = Convert.DBNull
          If Not IsDBNull(.totalNaoIncidenciaISSQN) Then comando.Parameters("@totalNaoIncidenciaISSQN").Value = .totalNaoIncidenciaISSQN Else comando.Parameters("@totalNaoIncidenciaISSQN").Value = Convert.DBNull
          If Not IsDBNull(.totalParciaisICMS) Then comando.Parameters("@totalParciaisICMS").Value = .totalParciaisICMS Else comando.Parameters("@totalParciaisICMS").Value = Convert.DBNull
          If Not IsDBNull(.totalParciaisISSQN) Then comando.Parameters("@totalParciaisISSQN").Value = .totalParciaisISSQN Else comando.Parameters("@totalParciaisISSQN").Value = Convert.DBNull
          If Not IsDBNull(.totalSubstTributariaICMS) Then comando.Parameters("@totalSubstTributariaICMS").Value = .totalSubstTributariaICMS Else comando.Parameters("@totalSubstTributariaICMS").Value = Convert.DBNull
          If Not IsDBNull(.totalSubstTributariaISSQN) Then comando.Parameters("@totalSubstTributariaISSQN").Value = .totalSubstTributariaISSQN Else comando.Parameters("@totalSubstTributariaISSQN").Value = Convert.DBNull
          If Not IsDBNull(.totalTroco) Then comando.Parameters("@totalTroco").Value = .totalTroco Else comando.Parameters("@totalTroco").Value = Convert.DBNull
          If Not IsDBNull(.totalVB) Then comando.Parameters("@totalVB").Value = .totalVB Else comando.Parameters("@totalVB").Value = Convert.DBNull
          If Not IsDBNull(.totalVendaLiquida) Then comando.Parameters("@totalVendaLiquida").Value = .totalVendaLiquida Else comando.Parameters("@totalVendaLiquida").Value = Convert.DBNull
      End With
      Try
        ' This is the only round trip. Its affected-row count is discarded, so the caller learns
        ' of a failure only through an exception.
        comando.ExecuteNonQuery()
        Return
      Catch ex As SqlException
        Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
      Catch ex_generico As Exception
        Throw ex_generico
      End Try
    End Sub

    Private Sub [_alterar](ByRef BDados As BancoDeDados, ByRef MFDLeiturasX_ReducoesZBO As MFDLeiturasX_ReducoesZBO) Implements IMFDLeiturasX_ReducoesZDAL._alterar
        Dim comando = _consultarComandoAtualizar(BDados.Conexao)
        Dim objMFDLeiturasX_ReducoesZ = MFDLeiturasX_ReducoesZBO

        With objMFDLeiturasX_ReducoesZ
          If Not IsDBNull(.contCCFCBP) Then comando.Parameters("@contCCF_CBP").Value = .contCCFCBP Else comando.Parameters("@contCCF_CBP").Value = Convert.DBNull
          If Not IsDBNull(.contCDC) Then comando.Parameters("@contCDC").Value = .contCDC Else comando.Parameters("@contCDC").Value = Convert.DBNull
          If Not IsDBNull(.contCFCBPC) Then comando.Parameters("@contCFC_BPC").Value = .contCFCBPC Else comando.Parameters("@contCFC_BPC").Value = Convert.DBNull
          If Not IsDBNull(.contCFD) Then comando.Parameters("@contCFD").Value = .contCFD Else comando.Parameters("@contCFD").Value = Convert.DBNull
          ' A key of 0 is sent as NULL here too. If the update text finds its row by an equality
          ' on @contCOO, a NULL there matches no row, and because the affected-row count is
          ' ignored the call still returns normally.
          If Not .contCOO = 0 Then comando.Parameters("@contCOO").Value = .contCOO Else comando.Parameters("@contCOO").Value = Convert.DBNull
          If Not IsDBNull(.contCRO) Then comando.Parameters("@contCRO").Value = .contCRO Else comando.Parameters("@contCRO").Value = Convert.DBNull
          If Not IsDBNull(.contCRZ) Then comando.Parameters("@contCRZ").Value = .contCRZ Else comando.Parameters("@contCRZ").Value = Convert.DBNull
          If Not IsDBNull(.contGNF) Then comando.Parameters("@contGNF").Value = .contGNF Else comando.Parameters("@contGNF").Value = Convert.DBNull
          If Not IsDBNull(.contGRG) Then comando.Parameters("@contGRG").Value = .contGRG Else comando.Parameters("@contGRG").Value = Convert.DBNull
          If Not IsDBNull(.contNFC) Then comando.Parameters("@contNFC").Value = .contNFC Else comando.Parameters("@contNFC").Value = Convert.DBNull
          If Not .DataReferencia = Nothing Then comando.Parameters("@DataReferencia").Value = .DataReferencia Else comando.Parameters("@DataReferencia").Value = Convert.DBNull
          If Not .HoraInicio = Nothing Then comando.Parameters("@HoraInicio").Value = .HoraInicio Else comando.Parameters("@HoraInicio").Value = Convert.DBNull
          If Not IsDBNull(.IcSincronizado) Then comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
          If Not IsDBNull(.indNCN) Then comando.Parameters("@indNCN").Value = .indNCN Else comando.Parameters("@indNCN").Value = Convert.DBNull
          If Not .mfdNumSerie Is Nothing Then comando.Parameters("@mfdNumSerie").Value = .mfdNumSerie Else comando.Parameters("@mfdNumSerie").Value = Convert.DBNull
          If Not IsDBNull(.mfdRestante) Then comando.Parameters("@mfdRestante").Value = .mfdRestante Else comando.Parameters("@mfdRestante").Value = Convert.DBNull
          If Not .tempoEmitindoFiscal = Nothing Then comando.Parameters("@tempoEmitindoFiscal").Value = .tempoEmitindoFiscal Else comando.Parameters("@tempoEmitindoFiscal").Value = Convert.DBNull
          If Not .tempoOperacional = Nothing Then comando.Parameters("@tempoOperacional").Value = .tempoOperacional Else comando.Parameters("@tempoOperacional").Value = Convert.DBNull
          If Not IsDBNull(.TipoImpressora) Then comando.Parameters("@TipoImpressora").Value = .TipoImpressora Else comando.Parameters("@TipoImpressora").Value = Convert.DBNull
          If Not IsDBNull(.totalAcresICMS) Then comando.Parameters("@totalAcresICMS").Value = .totalAcresICMS Else comando.Parameters("@totalAcresICMS").Value = Convert.DBNull
          If Not IsDBNull(.totalAcresISSQN) Then comando.Parameters("@totalAcresISSQN").Value = .totalAcresISSQN Else comando.Parameters("@totalAcresISSQN").Value = Convert.DBNull
          If Not IsDBNull(.totalAcresNF) Then comando.Parameters("@totalAcresNF").Value = .totalAcresNF Else comando.Parameters("@totalAcresNF").Value = Convert.DBNull
          If Not IsDBNull(.totalCancICMS) Then comando.Parameters("@totalCancICMS").Value = .totalCancICMS Else comando.Parameters("@totalCancICMS").Value = Convert.DBNull
          If Not IsDBNull(.totalCancISSQN) Then comando.Parameters("@totalCancISSQN").Value = .totalCancISSQN Else comando.Parameters("@totalCancISSQN").Value = Convert.DBNull
          If Not IsDBNull(.totalCancNF) Then comando.Parameters("@totalCancNF").Value = .totalCancNF Else comando.Parameters("@totalCancNF").Value = Convert.DBNull
          If Not IsDBNull(.totalDescICMS) Then comando.Parameters("@totalDescICMS").Value = .totalDescICMS Else comando.Parameters("@totalDescICMS").Value = Convert.DBNull
          If Not IsDBNull(.totalDescISSQN) Then comando.Parameters("@totalDescISSQN").Value = .totalDescISSQN Else comando.Parameters("@totalDescISSQN").Value = Convert.DBNull
          If Not IsDBNull(.totalDescNF) Then comando.Parameters("@totalDescNF").Value = .totalDescNF Else comando.Parameters("@totalDescNF").Value = Convert.DBNull
          If Not IsDBNull(.totalGT) Then comando.Parameters("@totalGT").Value = .totalGT Else comando.Parameters("@totalGT").Value = Convert.DBNull
          If Not IsDBNull(.totalImpostoICMS) Then comando.Parameters("@totalImpostoICMS").Value = .totalImpostoICMS Else comando.Parameters("@totalImpostoICMS").Value = Convert.DBNull
          If Not IsDBNull(.totalImpostoISSQN) Then comando.Parameters("@totalImpostoISSQN").Value = .totalImpostoISSQN Else comando.Parameters("@totalImpostoISSQN").Value = Convert.DBNull
          If Not IsDBNull(.totalIsencaoICMS) Then comando.Parameters("@totalIsencaoICMS").Value = .totalIsencaoICMS Else comando.Parameters("@totalIsencaoICMS").Value = Convert.DBNull
          If Not IsDBNull(.totalIsencaoISSQN) Then comando.Parameters("@totalIsencaoISSQN").Value = .totalIsencaoISSQN Else comando.Parameters("@totalIsencaoISSQN").Value = Convert.DBNull
          If Not IsDBNull(.totalISSQN) Then comando.Parameters("@totalISSQN").Value = .totalISSQN Else comando.Parameters("@totalISSQN").Value = Convert.DBNull
          If Not IsDBNull(.totalNaoIncidenciaICMS) Then comando.Parameters("@totalNaoIncidenciaICMS").Value = .totalNaoIncidenciaICMS Else comando.Parameters("@totalNaoIncidenciaICMS").Value = Convert.DBNull
          If Not IsDBNull(.totalNaoIncidenciaISSQN) Then comando.Parameters("@totalNaoIncidenciaISSQN").Value = .totalNaoIncidenciaISSQN Else comando.Parameters("@totalNaoIncidenciaISSQN").Value = Convert.DBNull
          If Not IsDBNull(.totalParciaisICMS) Then comando.Parameters("@totalParciaisICMS").Value = .totalParciaisICMS Else comando.Parameters("@totalParciaisICMS").Value = Convert.DBNull
          If Not IsDBNull(.totalParciaisISSQN) Then comando.Parameters("@totalParciaisISSQN").Value = .totalParciaisISSQN Else comando.Parameters("@totalParciaisISSQN").Value = Convert.DBNull
          If Not IsDBNull(.totalSubstTributariaICMS) Then comando.Parameters("@totalSubstTributariaICMS").Value = .totalSubstTributariaICMS Else comando.Parameters("@totalSubstTributariaICMS").Value = Convert.DBNull
          If Not IsDBNull(.totalSubstTributariaISSQN) Then comando.Parameters("@totalSubstTributariaISSQN").Value = .totalSubstTributariaISSQN Else comando.Parameters("@totalSubstTributariaISSQN").Value = Convert.DBNull
          If Not IsDBNull(.totalTroco) Then comando.Parameters("@totalTroco").Value = .totalTroco Else comando.Parameters("@totalTroco").Value = Convert.DBNull
          If Not IsDBNull(.totalVB) Then comando.Parameters("@totalVB").Value = .totalVB Else comando.Parameters("@totalVB").Value = Convert.DBNull
          If Not IsDBNull(.totalVendaLiquida) Then comando.Parameters("@totalVendaLiquida").Value = .totalVendaLiquida Else comando.Parameters("@totalVendaLiquida").Value = Convert.DBNull
      End With
      Try
        comando.ExecuteNonQuery()
        Return
      Catch ex As SqlException
        Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
      Catch ex_generico As Exception
        Throw ex_generico
      End Try
    End Sub

    Private Sub [_excluir](ByRef BDados As BancoDeDados, ByRef contCOO As Integer) Implements IMFDLeiturasX_ReducoesZDAL._excluir
        ' The builder declares only @contCOO and leaves its value unset. The value must be
        ' assigned before the command runs; a parameter whose Value is Nothing is reported by SQL
        ' Server as not supplied.
        Dim comando = _consultarComandoExcluir(BDados.Conexao, contCOO)

        comando.Parameters("@contCOO").Value = contCOO
    Try
        comando.ExecuteNonQuery()
        Return
      Catch ex As SqlException
        Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
      Catch ex_generico As Exception
        Throw ex_generico
      End Try
    End Sub

    ''' <summary>
    ''' Answers whether a row with the key exists. It runs _existeSQLSelect as a scalar query and
    ''' tests the first column of the first row as text.
    ''' </summary>
    Private Function [_existe](ByRef BDados As BancoDeDados, ByRef contCOO As Integer) As Boolean Implements IMFDLeiturasX_ReducoesZDAL._existe
        Dim strSQL = MFDLeiturasX_ReducoesZDALSQL._existeSQLSelect(contCOO)

        Dim comando As New System.Data.SqlClient.SqlCommand(strSQL, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        ' Same rule as _consultar: a key of 0 binds no parameter.
        If Not contCOO = 0 Then
            With comando
                .Parameters.Add("@contCOO", Data.SqlDbType.Int)
                .Parameters("@contCOO").Value = contCOO
            End With
        End If
        Try
            Dim contador As String
            ' With no row, ExecuteScalar returns Nothing and CType turns it into a Nothing string.
            ' VB's = treats a Nothing string as equal to String.Empty, so absence gives False. Any
            ' non-empty text gives True, including "0" from a numeric result of 0. The query must
            ' therefore yield no row or an empty value when the key is missing.
            contador = CType(comando.ExecuteScalar, String)
            If Not contador = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex_generico As Exception
            Throw ex_generico
        End Try
    End Function
    ''' <summary>
    ''' Returns the single integer produced by _consultarSQLSelectIdentificador, with no parameters.
    ''' When the query returns no row, ExecuteScalar gives Nothing and CType converts it to 0, so 0
    ''' can mean either an empty result or a real zero.
    ''' </summary>
    Private Function [_consultarIdentificador](ByRef BDados As BancoDeDados) As Integer Implements IMFDLeiturasX_ReducoesZDAL._consultarIdentificador
        Dim strSQL = MFDLeiturasX_ReducoesZDALSQL._consultarSQLSelectIdentificador()

        Dim comando As New System.Data.SqlClient.SqlCommand(strSQL, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        Try
            Return CType(comando.ExecuteScalar, Integer)
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex_generico As Exception
            Throw ex_generico
        End Try
    End Function
    ''' <summary>
    ''' Reads one integer for the key from _obterNoCheckSumSQLSelect and maps a NULL result to 0; a
    ''' key of 0 binds no parameter, as in _consultar.
    ''' </summary>
    Private Function [_obterNoCheckSum](ByRef BDados As BancoDeDados, ByRef contCOO As Integer) As Integer Implements IMFDLeiturasX_ReducoesZDAL._obterNoCheckSum
        Dim strSQL = MFDLeiturasX_ReducoesZDALSQL._obterNoCheckSumSQLSelect(contCOO)
        Dim comando As New System.Data.SqlClient.SqlCommand(strSQL, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        If Not contCOO = 0 Then
            With comando
                .Parameters.Add("@contCOO", Data.SqlDbType.Int)
                .Parameters("@contCOO").Value = contCOO
            End With
        End If
        Try
            ' The statement runs twice: once to test the result for DBNull, then again to fetch
            ' it. Example: a NULL result returns 0 after one round trip, while a value of 37 takes
            ' two, and the method returns whatever the second run yields. With no row at all,
            ' Nothing is not DBNull, so the second run happens and CType turns Nothing into 0.
            If IsDBNull(comando.ExecuteScalar()) Then
            Return 0
          Else
            Return CType(comando.ExecuteScalar(), Integer)
          End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex_generico As Exception
            Throw ex_generico
        End Try
    End Function
    ''' <summary>
    ''' This overload takes no key and removes every row by running _apagarTodosSQL. It binds
    ''' nothing and, like the other writes, ignores how many rows were affected.
    ''' </summary>
    Private Sub [_excluir](ByRef BDados As BancoDeDados) Implements IMFDLeiturasX_ReducoesZDAL._excluir
        Dim strSQL = MFDLeiturasX_ReducoesZDALSQL._apagarTodosSQL()
        Dim comando As New SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex_generico As Exception
            Throw ex_generico
        End Try
    End Sub

#End Region

#Region "Rotinas"


    ''' <summary>
    ''' Builds the insert command with all 43 parameters declared and no values set, and returns it
    ''' without running it. _incluir must fill every one, because SQL Server reports a parameter
    ''' with no value as not supplied.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQLInsert = MFDLeiturasX_ReducoesZDALSQL._consultarSQLInsert

        Dim comando = New System.Data.SqlClient.SqlCommand(strSQLInsert, CType(conexao, System.Data.SqlClient.SqlConnection))
        With comando
            ' The arguments are name, SQL type, size and source column. The source column matters
            ' only when a data adapter uses the command; this class sets values directly. For
            ' fixed-length types such as Int, DateTime and Bit the size has no effect.
            .Parameters.Add("@contCCF_CBP", Data.SqlDbType.Int, 10, "contCCF_CBP")
            .Parameters.Add("@contCDC", Data.SqlDbType.Int, 10, "contCDC")
            .Parameters.Add("@contCFC_BPC", Data.SqlDbType.Int, 10, "contCFC_BPC")
            .Parameters.Add("@contCFD", Data.SqlDbType.Int, 10, "contCFD")
            .Parameters.Add("@contCOO", Data.SqlDbType.Int, 10, "contCOO")
            .Parameters.Add("@contCRO", Data.SqlDbType.Int, 10, "contCRO")
            .Parameters.Add("@contCRZ", Data.SqlDbType.Int, 10, "contCRZ")
            .Parameters.Add("@contGNF", Data.SqlDbType.Int, 10, "contGNF")
            .Parameters.Add("@contGRG", Data.SqlDbType.Int, 10, "contGRG")
            .Parameters.Add("@contNFC", Data.SqlDbType.Int, 10, "contNFC")
            .Parameters.Add("@DataReferencia", Data.SqlDbType.DateTime, 10, "DataReferencia")
            .Parameters.Add("@HoraInicio", Data.SqlDbType.DateTime, 10, "HoraInicio")
            .Parameters.Add("@Ic_Sincronizado", Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@indNCN", Data.SqlDbType.Int, 10, "indNCN")
            ' mfdNumSerie is the only text parameter. Its size of 30 caps the value sent, so
            ' longer strings are cut to 30 characters.
            .Parameters.Add("@mfdNumSerie", Data.SqlDbType.VarChar, 30, "mfdNumSerie")
            .Parameters.Add("@mfdRestante", Data.SqlDbType.Int, 10, "mfdRestante")
            .Parameters.Add("@tempoEmitindoFiscal", Data.SqlDbType.DateTime, 10, "tempoEmitindoFiscal")
            .Parameters.Add("@tempoOperacional", Data.SqlDbType.DateTime, 10, "tempoOperacional")
            .Parameters.Add("@TipoImpressora", Data.SqlDbType.Int, 10, "TipoImpressora")
            ' Size has no effect on Decimal parameters. Precision and scale are not set, so they
            ' come from each value as it is bound, and SQL Server converts it to the column's
            ' type.
            .Parameters.Add("@totalAcresICMS", Data.SqlDbType.Decimal, 15, "totalAcresICMS")
            .Parameters.Add("@totalAcresISSQN", Data.SqlDbType.Decimal, 15, "totalAcresISSQN")
            .Parameters.Add("@totalAcresNF", Data.SqlDbType.Decimal, 15, "totalAcresNF")
            .Parameters.Add("@totalCancICMS", Data.SqlDbType.Decimal, 15, "totalCancICMS")
            .Parameters.Add("@totalCancISSQN", Data.SqlDbType.Decimal, 15, "totalCancISSQN")
            .Parameters.Add("@totalCancNF", Data.SqlDbType.Decimal, 15, "totalCancNF")
            .Parameters.Add("@totalDescICMS", Data.SqlDbType.Decimal, 15, "totalDescICMS")
            .Parameters.Add("@totalDescISSQN", Data.SqlDbType.Decimal, 15, "totalDescISSQN")
            .Parameters.Add("@totalDescNF", Data.SqlDbType.Decimal, 15, "totalDescNF")
            .Parameters.Add("@totalGT", Data.SqlDbType.Decimal, 15, "totalGT")
            .Parameters.Add("@totalImpostoICMS", Data.SqlDbType.Decimal, 15, "totalImpostoICMS")
            .Parameters.Add("@totalImpostoISSQN", Data.SqlDbType.Decimal, 15, "totalImpostoISSQN")
            .Parameters.Add("@totalIsencaoICMS", Data.SqlDbType.Decimal, 15, "totalIsencaoICMS")
            .Parameters.Add("@totalIsencaoISSQN", Data.SqlDbType.Decimal, 15, "totalIsencaoISSQN")
            .Parameters.Add("@totalISSQN", Data.SqlDbType.Decimal, 15, "totalISSQN")
            .Parameters.Add("@totalNaoIncidenciaICMS", Data.SqlDbType.Decimal, 15, "totalNaoIncidenciaICMS")
            .Parameters.Add("@totalNaoIncidenciaISSQN", Data.SqlDbType.Decimal, 15, "totalNaoIncidenciaISSQN")
            .Parameters.Add("@totalParciaisICMS", Data.SqlDbType.Decimal, 15, "totalParciaisICMS")
            .Parameters.Add("@totalParciaisISSQN", Data.SqlDbType.Decimal, 15, "totalParciaisISSQN")
            .Parameters.Add("@totalSubstTributariaICMS", Data.SqlDbType.Decimal, 15, "totalSubstTributariaICMS")
            .Parameters.Add("@totalSubstTributariaISSQN", Data.SqlDbType.Decimal, 15, "totalSubstTributariaISSQN")
            .Parameters.Add("@totalTroco", Data.SqlDbType.Decimal, 15, "totalTroco")
            .Parameters.Add("@totalVB", Data.SqlDbType.Decimal, 15, "totalVB")
            .Parameters.Add("@totalVendaLiquida", Data.SqlDbType.Decimal, 15, "totalVendaLiquida")
        End With
        Return comando
    End Function
    ''' <summary>
    ''' Declares the same parameters as _consultarComandoIncluir, but over the update text. The two
    ''' lists are kept separately, so adding a column means adding it to both builders and to both
    ''' fill blocks.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQLUpdate = MFDLeiturasX_ReducoesZDALSQL._consultarSQLUpdate

        Dim comando = New System.Data.SqlClient.SqlCommand(strSQLUpdate, CType(conexao, System.Data.SqlClient.SqlConnection))
        With comando
            .Parameters.Add("@contCCF_CBP", Data.SqlDbType.Int, 10, "contCCF_CBP")
            .Parameters.Add("@contCDC", Data.SqlDbType.Int, 10, "contCDC")
            .Parameters.Add("@contCFC_BPC", Data.SqlDbType.Int, 10, "contCFC_BPC")
            .Parameters.Add("@contCFD", Data.SqlDbType.Int, 10, "contCFD")
            .Parameters.Add("@contCOO", Data.SqlDbType.Int, 10, "contCOO")
            .Parameters.Add("@contCRO", Data.SqlDbType.Int, 10, "contCRO")
            .Parameters.Add("@contCRZ", Data.SqlDbType.Int, 10, "contCRZ")
            .Parameters.Add("@contGNF", Data.SqlDbType.Int, 10, "contGNF")
            .Parameters.Add("@contGRG", Data.SqlDbType.Int, 10, "contGRG")
            .Parameters.Add("@contNFC", Data.SqlDbType.Int, 10, "contNFC")
            .Parameters.Add("@DataReferencia", Data.SqlDbType.DateTime, 10, "DataReferencia")
            .Parameters.Add("@HoraInicio", Data.SqlDbType.DateTime, 10, "HoraInicio")
            .Parameters.Add("@Ic_Sincronizado", Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@indNCN", Data.SqlDbType.Int, 10, "indNCN")
            .Parameters.Add("@mfdNumSerie", Data.SqlDbType.VarChar, 30, "mfdNumSerie")
            .Parameters.Add("@mfdRestante", Data.SqlDbType.Int, 10, "mfdRestante")
            .Parameters.Add("@tempoEmitindoFiscal", Data.SqlDbType.DateTime, 10, "tempoEmitindoFiscal")
            .Parameters.Add("@tempoOperacional", Data.SqlDbType.DateTime, 10, "tempoOperacional")
            .Parameters.Add("@TipoImpressora", Data.SqlDbType.Int, 10, "TipoImpressora")
            .Parameters.Add("@totalAcresICMS", Data.SqlDbType.Decimal, 15, "totalAcresICMS")
            .Parameters.Add("@totalAcresISSQN", Data.SqlDbType.Decimal, 15, "totalAcresISSQN")
            .Parameters.Add("@totalAcresNF", Data.SqlDbType.Decimal, 15, "totalAcresNF")
            .Parameters.Add("@totalCancICMS", Data.SqlDbType.Decimal, 15, "totalCancICMS")
            .Parameters.Add("@totalCancISSQN", Data.SqlDbType.Decimal, 15, "totalCancISSQN")
            .Parameters.Add("@totalCancNF", Data.SqlDbType.Decimal, 15, "totalCancNF")
            .Parameters.Add("@totalDescICMS", Data.SqlDbType.Decimal, 15, "totalDescICMS")
            .Parameters.Add("@totalDescISSQN", Data.SqlDbType.Decimal, 15, "totalDescISSQN")
            .Parameters.Add("@totalDescNF", Data.SqlDbType.Decimal, 15, "totalDescNF")
            .Parameters.Add("@totalGT", Data.SqlDbType.Decimal, 15, "totalGT")
            .Parameters.Add("@totalImpostoICMS", Data.SqlDbType.Decimal, 15, "totalImpostoICMS")
            .Parameters.Add("@totalImpostoISSQN", Data.SqlDbType.Decimal, 15, "totalImpostoISSQN")
            .Parameters.Add("@totalIsencaoICMS", Data.SqlDbType.Decimal, 15, "totalIsencaoICMS")
            .Parameters.Add("@totalIsencaoISSQN", Data.SqlDbType.Decimal, 15, "totalIsencaoISSQN")
            .Parameters.Add("@totalISSQN", Data.SqlDbType.Decimal, 15, "totalISSQN")
            .Parameters.Add("@totalNaoIncidenciaICMS", Data.SqlDbType.Decimal, 15, "totalNaoIncidenciaICMS")
            .Parameters.Add("@totalNaoIncidenciaISSQN", Data.SqlDbType.Decimal, 15, "totalNaoIncidenciaISSQN")
            .Parameters.Add("@totalParciaisICMS", Data.SqlDbType.Decimal, 15, "totalParciaisICMS")
            .Parameters.Add("@totalParciaisISSQN", Data.SqlDbType.Decimal, 15, "totalParciaisISSQN")
            .Parameters.Add("@totalSubstTributariaICMS", Data.SqlDbType.Decimal, 15, "totalSubstTributariaICMS")
            .Parameters.Add("@totalSubstTributariaISSQN", Data.SqlDbType.Decimal, 15, "totalSubstTributariaISSQN")
            .Parameters.Add("@totalTroco", Data.SqlDbType.Decimal, 15, "totalTroco")
            .Parameters.Add("@totalVB", Data.SqlDbType.Decimal, 15, "totalVB")
            .Parameters.Add("@totalVendaLiquida", Data.SqlDbType.Decimal, 15, "totalVendaLiquida")
        End With
        Return comando
    End Function
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef contCOO As Integer) As System.Data.Common.DbCommand
        Dim strSQLDelete = MFDLeiturasX_ReducoesZDALSQL._consultarSQLDelete

        Dim comando = New System.Data.SqlClient.SqlCommand(strSQLDelete, CType(conexao, System.Data.SqlClient.SqlConnection))
        With comando
            .Parameters.Add("@contCOO", Data.SqlDbType.Int, 10, "contCOO")
        End With
        Return comando
    End Function

#End Region

End Class
