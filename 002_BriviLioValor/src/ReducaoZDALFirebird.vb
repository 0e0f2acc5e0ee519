' Reads, inserts, updates and deletes records in a Firebird database, taking the SQL text from
' ReducaoZDALSQLFirebird and binding values from a ReducaoZIntegracaoVO or a single integer code.
' Each write method builds its command through a private helper that registers the parameters,
' fills them from the value object, enlists the command in the caller's transaction, runs it and
' disposes it. The caller owns the connection and the transaction, must open the connection first,
' and decides when to commit or roll back. Every Firebird error is rethrown as
' ExecuteSqlException, with a message built from the command and the error.
Imports System.Data.SqlClient
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' The interface methods are implemented as Private members, so callers reach them only through an
''' IReducaoZ reference. The class keeps no state between calls.
''' </summary>
Public Class ReducaoZDALFirebird
    Implements IReducaoZ

    ''' <summary>
    ''' Returns an open reader over the query result. The command is not disposed here, and the
    ''' reader is handed to the caller, who must close it before the connection can run another
    ''' reader.
    ''' </summary>
    Private Function _consultar(ByRef Conexao As FbConnection, ByRef CodReducao As Integer) As FbDataReader Implements IReducaoZ._consultar
        ' The SQL text is chosen from the same code that is bound below, so the builder decides
        ' whether the statement refers to @CodReducao at all.
        Dim StringSQL As String = ReducaoZDALSQLFirebird._consultarSQL(CodReducao)
        Dim Comando As FbCommand = New FbCommand(StringSQL, Conexao)

        ' For an Integer, Nothing is 0, so this test skips the parameter when CodReducao is 0. For
        ' example, _consultar(con, 0) runs the SQL built for 0 with no parameters attached.
        If CodReducao <> Nothing Then
            With Comando
                .Parameters.Add("@CodReducao", SqlDbType.Int)
                .Parameters("@CodReducao").Value = CodReducao
            End With
        End If
        ' ExecuteReader needs the connection to be open already; nothing in this class opens it.
        Try
            Return Comando.ExecuteReader
        Catch ex As FbException
            ' Firebird errors are wrapped so that the new exception's message carries the SQL and
            ' its parameter values, while the original error stays available as InnerException.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the value object inside the caller's transaction. All 24 parameters
    ''' registered by _consultarComandoIncluir are filled before the statement runs, so none is left
    ''' without a value.
    ''' </summary>
    Private Sub _incluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef ReducaoZIntegracaoVO As Comum.ReducaoZIntegracaoVO) Implements IReducaoZ._incluir
        ' Each call gets a fresh command with its parameters already declared. Only the values are
        ' set below.
        Dim Comando As FbCommand = _consultarComandoIncluir(Conexao)

        With ReducaoZIntegracaoVO
            ' For value-type properties, comparing with Nothing compares with the type's default
            ' value (0, or Date.MinValue for dates). A real zero such as CodReducao = 0 is
            ' therefore stored as NULL, not 0.
            If .CodReducao <> Nothing Then
                Comando.Parameters("@CODREDUCAO").Value = .CodReducao
            Else
                Comando.Parameters("@CODREDUCAO").Value = System.Convert.DBNull
            End If
            ' A date equal to its default (Date.MinValue) is written as NULL, so callers can leave
            ' Data unset to mean "no date".
            If .Data <> Nothing Then
                Comando.Parameters("@DATA").Value = .Data
            Else
                Comando.Parameters("@DATA").Value = System.Convert.DBNull
            End If
            If .NroTerminal <> Nothing Then
                Comando.Parameters("@NroTerminal").Value = .NroTerminal
            Else
                Comando.Parameters("@NroTerminal").Value = System.Convert.DBNull
            End If
            ' In Visual Basic, a string that is Nothing compares equal to String.Empty, so both a
            ' missing and an empty serial number become NULL.
            If .NroSerie <> String.Empty Then
                Comando.Parameters("@NROSERIE").Value = .NroSerie
            Else
                Comando.Parameters("@NROSERIE").Value = System.Convert.DBNull
            End If
            If .Modelo <> String.Empty Then
                Comando.Parameters("@MODELO").Value = .Modelo
            Else
                Comando.Parameters("@MODELO").Value = System.Convert.DBNull
            End If
            If .Cooi <> Nothing Then
                Comando.Parameters("@COOI").Value = .Cooi
            Else
                Comando.Parameters("@COOI").Value = System.Convert.DBNull
            End If
            If .Coof <> Nothing Then
                Comando.Parameters("@COOF").Value = .Coof
            Else
                Comando.Parameters("@COOF").Value = System.Convert.DBNull
            End If
            If .Cooz <> Nothing Then
                Comando.Parameters("@COOZ").Value = .Cooz
            Else
                Comando.Parameters("@COOZ").Value = System.Convert.DBNull
            End If
            ' This group is tested with IsDBNull rather than Nothing. Only an explicit DBNull
            ' becomes NULL, and a zero such as GtInicial = 0 is written as 0.
            If Not IsDBNull(.GtInicial) Then
                Comando.Parameters("@GTINICIAL").Value = .GtInicial
            Else
                Comando.Parameters("@GTINICIAL").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.GtFinal) Then
                Comando.Parameters("@GTFINAL").Value = .GtFinal
            Else
                Comando.Parameters("@GTFINAL").Value = System.Convert.DBNull
            End If
            ' Back to the Nothing test: VendaLIQ = 0 is sent as NULL, unlike the IsDBNull-tested
            ' totals above, where 0 is kept.
            If .VendaLIQ <> Nothing Then
                Comando.Parameters("@VENDALIQ").Value = .VendaLIQ
            Else
                Comando.Parameters("@VENDALIQ").Value = System.Convert.DBNull
            End If
            If .VendaBruta <> Nothing Then
                Comando.Parameters("@VENDABRUTA").Value = .VendaBruta
            Else
                Comando.Parameters("@VENDABRUTA").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.Isentos) Then
                Comando.Parameters("@ISENTOS").Value = .Isentos
            Else
                Comando.Parameters("@ISENTOS").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.Ntb) Then
                Comando.Parameters("@NTB").Value = .Ntb
            Else
                Comando.Parameters("@NTB").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.Stb) Then
                Comando.Parameters("@STB").Value = .Stb
            Else
                Comando.Parameters("@STB").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.Canc) Then
                Comando.Parameters("@CANC").Value = .Canc
            Else
                Comando.Parameters("@CANC").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.Descontos) Then
                Comando.Parameters("@DESCONTOS").Value = .Descontos
            Else
                Comando.Parameters("@DESCONTOS").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CRO) Then
                Comando.Parameters("@CRO").Value = .CRO
            Else
                Comando.Parameters("@CRO").Value = System.Convert.DBNull
            End If
            If .IdEmpresa <> Nothing Then
                Comando.Parameters("@IDEMPRESA").Value = .IdEmpresa
            Else
                Comando.Parameters("@IDEMPRESA").Value = System.Convert.DBNull
            End If
            If .Crz <> Nothing Then
                Comando.Parameters("@CRZ").Value = .Crz
            Else
                Comando.Parameters("@CRZ").Value = System.Convert.DBNull
            End If
            If .Acres <> Nothing Then
                Comando.Parameters("@ACRES").Value = .Acres
            Else
                Comando.Parameters("@ACRES").Value = System.Convert.DBNull
            End If
            If .OpNf <> Nothing Then
                Comando.Parameters("@OPNF").Value = .OpNf
            Else
                Comando.Parameters("@OPNF").Value = System.Convert.DBNull
            End If
            ' Verificado follows the string rule, so an empty or missing flag is stored as NULL.
            If .Verificado <> String.Empty Then
                Comando.Parameters("@VERIFICADO").Value = .Verificado
            Else
                Comando.Parameters("@VERIFICADO").Value = System.Convert.DBNull
            End If
            ' As with Data, a default date value turns into NULL for DATAREDUCAO.
            If .DtDataReducao <> Nothing Then
                Comando.Parameters("@DATAREDUCAO").Value = .DtDataReducao
            Else
                Comando.Parameters("@DATAREDUCAO").Value = System.Convert.DBNull
            End If
        End With
        ' The transaction must be assigned before execution so that the insert takes part in the
        ' caller's unit of work. Committing is left to the caller.
        Try
            Comando.Transaction = FbTransacao
            Comando.ExecuteNonQuery()
        Catch ex As FbException
            ' Same wrapping as in _consultar. The message is built before the Finally block
            ' disposes the command.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally
            ' The command is disposed whether execution succeeds or fails. The connection and
            ' transaction are not touched, because they belong to the caller.
            Comando.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Updates a row using the same 24 values and the same NULL rules as _incluir. Only the SQL
    ''' text, taken from _consultarSQLUpdate, differs, and it decides which parameter identifies the
    ''' row.
    ''' </summary>
    Private Sub _alterar(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef ReducaoZIntegracaoVO As Comum.ReducaoZIntegracaoVO) Implements IReducaoZ._alterar
        ' This builder registers exactly the same parameter set as the insert builder, so the
        ' value-binding block below mirrors _incluir line for line.
        Dim Comando As FbCommand = _consultarComandoAtualizar(Conexao)

        ' Any change to the NULL rule for a field must be made here and in _incluir alike, or an
        ' update could store NULL where an insert stored 0, or the reverse.
        With ReducaoZIntegracaoVO
            If .CodReducao <> Nothing Then
                Comando.Parameters("@CODREDUCAO").Value = .CodReducao
            Else
                Comando.Parameters("@CODREDUCAO").Value = System.Convert.DBNull
            End If
            If .Data <> Nothing Then
                Comando.Parameters("@DATA").Value = .Data
            Else
                Comando.Parameters("@DATA").Value = System.Convert.DBNull
            End If
            If .NroTerminal <> Nothing Then
                Comando.Parameters("@NroTerminal").Value = .NroTerminal
            Else
                Comando.Parameters("@NroTerminal").Value = System.Convert.DBNull
            End If
            If .NroSerie <> String.Empty Then
                Comando.Parameters("@NROSERIE").Value = .NroSerie
            Else
                Comando.Parameters("@NROSERIE").Value = System.Convert.DBNull
            End If
            If .Modelo <> String.Empty Then
                Comando.Parameters("@MODELO").Value = .Modelo
            Else
                Comando.Parameters("@MODELO").Value = System.Convert.DBNull
            End If
            If .Cooi <> Nothing Then
                Comando.Parameters("@COOI").Value = .Cooi
            Else
                Comando.Parameters("@COOI").Value = System.Convert.DBNull
            End If
            If .Coof <> Nothing Then
                Comando.Parameters("@COOF").Value = .Coof
            Else
                Comando.Parameters("@COOF").Value = System.Convert.DBNull
            End If
            If .Cooz <> Nothing Then
                Comando.Parameters("@COOZ").Value = .Cooz
            Else
                Comando.Parameters("@COOZ").Value = System.Convert.DBNull
            End If
            ' Values tested with IsDBNull keep zeros on update too. For example, Descontos = 0 is
            ' written as 0, while Cooz = 0 above is written as NULL.
            If Not IsDBNull(.GtInicial) Then
                Comando.Parameters("@GTINICIAL").Value = .GtInicial
            Else
                Comando.Parameters("@GTINICIAL").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.GtFinal) Then
                Comando.Parameters("@GTFINAL").Value = .GtFinal
            Else
                Comando.Parameters("@GTFINAL").Value = System.Convert.DBNull
            End If
            If .VendaLIQ <> Nothing Then
                Comando.Parameters("@VENDALIQ").Value = .VendaLIQ
            Else
                Comando.Parameters("@VENDALIQ").Value = System.Convert.DBNull
            End If
            If .VendaBruta <> Nothing Then
                Comando.Parameters("@VENDABRUTA").Value = .VendaBruta
            Else
                Comando.Parameters("@VENDABRUTA").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.Isentos) Then
                Comando.Parameters("@ISENTOS").Value = .Isentos
            Else
                Comando.Parameters("@ISENTOS").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.Ntb) Then
                Comando.Parameters("@NTB").Value = .Ntb
            Else
                Comando.Parameters("@NTB").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.Stb) Then
                Comando.Parameters("@STB").Value = .Stb
            Else
                Comando.Parameters("@STB").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.Canc) Then
                Comando.Parameters("@CANC").Value = .Canc
            Else
                Comando.Parameters("@CANC").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.Descontos) Then
                Comando.Parameters("@DESCONTOS").Value = .Descontos
            Else
                Comando.Parameters("@DESCONTOS").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CRO) Then
                Comando.Parameters("@CRO").Value = .CRO
            Else
                Comando.Parameters("@CRO").Value = System.Convert.DBNull
            End If
            If .IdEmpresa <> Nothing Then
                Comando.Parameters("@IDEMPRESA").Value = .IdEmpresa
            Else
                Comando.Parameters("@IDEMPRESA").Value = System.Convert.DBNull
            End If
            If .Crz <> Nothing Then
                Comando.Parameters("@CRZ").Value = .Crz
            Else
                Comando.Parameters("@CRZ").Value = System.Convert.DBNull
            End If
            If .Acres <> Nothing Then
                Comando.Parameters("@ACRES").Value = .Acres
            Else
                Comando.Parameters("@ACRES").Value = System.Convert.DBNull
            End If
            If .OpNf <> Nothing Then
                Comando.Parameters("@OPNF").Value = .OpNf
            Else
                Comando.Parameters("@OPNF").Value = System.Convert.DBNull
            End If
            If .Verificado <> String.Empty Then
                Comando.Parameters("@VERIFICADO").Value = .Verificado
            Else
                Comando.Parameters("@VERIFICADO").Value = System.Convert.DBNull
            End If
            If .DtDataReducao <> Nothing Then
                Comando.Parameters("@DATAREDUCAO").Value = .DtDataReducao
            Else
                Comando.Parameters("@DATAREDUCAO").Value = System.Convert.DBNull
            End If
        End With
        Try
            ' Enlisting in the caller's transaction lets the update be rolled back together with
            ' the caller's other changes.
            Comando.Transaction = FbTransacao
            Comando.ExecuteNonQuery()
        Catch ex As FbException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally
            Comando.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by code inside the caller's transaction. Unlike _consultar, the parameter is always
    ''' bound, so CodReducao = 0 is sent as the value 0 instead of being skipped.
    ''' </summary>
    Private Sub _excluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef CodReducao As Integer) Implements IReducaoZ._excluir
        ' The builder receives CodReducao but only declares the parameter, so the value still has
        ' to be assigned on the next line.
        Dim Comando As FbCommand = Me._consultarComandoExcluir(Conexao, CodReducao)
        ' The name is looked up with different letter case than the "@CODREDUCAO" declared in the
        ' builder. The lookup depends on how the Firebird parameter collection matches names.
        Comando.Parameters("@CodReducao").Value = CodReducao
        Try
            ' The delete takes effect only when the caller commits the transaction.
            Comando.Transaction = FbTransacao
            Comando.ExecuteNonQuery()
        Catch ex As FbException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally
            ' The command is released here even when the delete fails. The caller still owns the
            ' connection.
            Comando.Dispose()
        End Try
    End Sub

    '
    ' Consultar Comandos...
    '
    Private Function _consultarComandoIncluir(ByRef Conexao As FbConnection) As FbCommand
        ' Builds an insert command with no values yet. The parameter names must match the
        ' placeholders in the SQL returned by _consultarSQLInsert, and _incluir must assign every
        ' one of them.
        Dim StringSQL As String
        StringSQL = ReducaoZDALSQLFirebird._consultarSQLInsert()
        Dim Comando As FbCommand = New FbCommand(StringSQL, Conexao)

        ' The fourth argument names the source column, which a data adapter would use to map
        ' parameters to table columns. Here the values are set directly instead.
        Comando.Parameters.Add("@CODREDUCAO", SqlDbType.Int, 10, "CODREDUCAO")
        Comando.Parameters.Add("@DATA", SqlDbType.Date, 15, "DATA")
        Comando.Parameters.Add("@NROTERMINAL", SqlDbType.Int, 10, "NROTERMINAL")
        Comando.Parameters.Add("@NROSERIE", SqlDbType.NVarChar, 50, "NROSERIE")
        ' MODELO is declared with size 2 and NROSERIE with size 50. These sizes limit how much
        ' text the parameter carries.
        Comando.Parameters.Add("@MODELO", SqlDbType.VarChar, 2, "MODELO")
        Comando.Parameters.Add("@COOI", SqlDbType.Int, 10, "COOI")
        Comando.Parameters.Add("@COOF", SqlDbType.Int, 10, "COOF")
        Comando.Parameters.Add("@COOZ", SqlDbType.Int, 10, "COOZ")
        ' Money-like totals are declared as Decimal with size 15. The scale is left to the column
        ' definition in the database.
        Comando.Parameters.Add("@GTINICIAL", SqlDbType.Decimal, 15, "GTINICIAL")
        Comando.Parameters.Add("@GTFINAL", SqlDbType.Decimal, 15, "GTFINAL")
        Comando.Parameters.Add("@VENDALIQ", SqlDbType.Decimal, 15, "VENDALIQ")
        Comando.Parameters.Add("@VENDABRUTA", SqlDbType.Decimal, 15, "VENDABRUTA")
        Comando.Parameters.Add("@ISENTOS", SqlDbType.Decimal, 15, "ISENTOS")
        Comando.Parameters.Add("@NTB", SqlDbType.Decimal, 15, "NTB")
        Comando.Parameters.Add("@STB", SqlDbType.Decimal, 15, "STB")
        Comando.Parameters.Add("@CANC", SqlDbType.Decimal, 15, "CANC")
        Comando.Parameters.Add("@DESCONTOS", SqlDbType.Decimal, 15, "DESCONTOS")
        Comando.Parameters.Add("@CRO", SqlDbType.Int, 10, "CRO")
        Comando.Parameters.Add("@IDEMPRESA", SqlDbType.Int, 10, "IDEMPRESA")
        Comando.Parameters.Add("@CRZ", SqlDbType.Int, 10, "CRZ")
        Comando.Parameters.Add("@ACRES", SqlDbType.Decimal, 15, "ACRES")
        Comando.Parameters.Add("@OPNF", SqlDbType.Decimal, 15, "OPNF")
        ' VERIFICADO holds at most one character.
        Comando.Parameters.Add("@VERIFICADO", SqlDbType.NVarChar, 1, "VERIFICADO")
        ' DATAREDUCAO carries date and time, while DATA above is declared as a date only.
        Comando.Parameters.Add("@DATAREDUCAO", SqlDbType.DateTime, 15, "DATAREDUCAO")

        Return Comando
    End Function

    ''' <summary>
    ''' Builds an update command with the same 24 parameters as the insert builder. Its names must
    ''' match the placeholders in the SQL returned by _consultarSQLUpdate.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef Conexao As FbConnection) As FbCommand
        Dim StringSQL As String
        StringSQL = ReducaoZDALSQLFirebird._consultarSQLUpdate()
        Dim Comando As FbCommand = New FbCommand(StringSQL, Conexao)

        ' Adding a field means adding it here, in _consultarComandoIncluir, in both value-binding
        ' blocks, and in the SQL text.
        Comando.Parameters.Add("@CODREDUCAO", SqlDbType.Int, 10, "CODREDUCAO")
        Comando.Parameters.Add("@DATA", SqlDbType.Date, 15, "DATA")
        Comando.Parameters.Add("@NROTERMINAL", SqlDbType.Int, 10, "NROTERMINAL")
        Comando.Parameters.Add("@NROSERIE", SqlDbType.NVarChar, 50, "NROSERIE")
        Comando.Parameters.Add("@MODELO", SqlDbType.VarChar, 2, "MODELO")
        Comando.Parameters.Add("@COOI", SqlDbType.Int, 10, "COOI")
        Comando.Parameters.Add("@COOF", SqlDbType.Int, 10, "COOF")
        Comando.Parameters.Add("@COOZ", SqlDbType.Int, 10, "COOZ")
        Comando.Parameters.Add("@GTINICIAL", SqlDbType.Decimal, 15, "GTINICIAL")
        Comando.Parameters.Add("@GTFINAL", SqlDbType.Decimal, 15, "GTFINAL")
        Comando.Parameters.Add("@VENDALIQ", SqlDbType.Decimal, 15, "VENDALIQ")
        Comando.Parameters.Add("@VENDABRUTA", SqlDbType.Decimal, 15, "VENDABRUTA")
        Comando.Parameters.Add("@ISENTOS", SqlDbType.Decimal, 15, "ISENTOS")
        Comando.Parameters.Add("@NTB", SqlDbType.Decimal, 15, "NTB")
        Comando.Parameters.Add("@STB", SqlDbType.Decimal, 15, "STB")
        Comando.Parameters.Add("@CANC", SqlDbType.Decimal, 15, "CANC")
        Comando.Parameters.Add("@DESCONTOS", SqlDbType.Decimal, 15, "DESCONTOS")
        Comando.Parameters.Add("@CRO", SqlDbType.Int, 10, "CRO")
        Comando.Parameters.Add("@IDEMPRESA", SqlDbType.Int, 10, "IDEMPRESA")
        Comando.Parameters.Add("@CRZ", SqlDbType.Int, 10, "CRZ")
        Comando.Parameters.Add("@ACRES", SqlDbType.Decimal, 15, "ACRES")
        Comando.Parameters.Add("@OPNF", SqlDbType.Decimal, 15, "OPNF")
        Comando.Parameters.Add("@VERIFICADO", SqlDbType.NVarChar, 1, "VERIFICADO")
        Comando.Parameters.Add("@DATAREDUCAO", SqlDbType.DateTime, 15, "DATAREDUCAO")

        Return Comando
    End Function

    ''' <summary>
    ''' Builds a delete command with a single parameter. The CodReducao argument is not used to
    ''' build the command, and _excluir assigns the value.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef Conexao As FbConnection, ByRef CodReducao As Integer) As FbCommand
        Dim StringSQL As String
        StringSQL = ReducaoZDALSQLFirebird._consultarSQLDelete()
        Dim Comando As FbCommand = New FbCommand(StringSQL, Conexao)

        ' This parameter must match the placeholder in the SQL returned by _consultarSQLDelete, or
        ' execution raises an FbException that _excluir wraps in ExecuteSqlException.
        Comando.Parameters.Add("@CODREDUCAO", SqlDbType.Int, 10, "CODREDUCAO")

        Return Comando
    End Function
End Class
