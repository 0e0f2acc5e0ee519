' Stores and reads cash-register sale records in a Firebird database through the ICaixaVenda
' interface. The read returns an open data reader, while insert, update and delete run inside a
' transaction that the caller supplies. Insert and update each build a fresh command whose
' fourteen typed parameters come from the builder functions at the end of the class. They then
' copy the value object's fields into those parameters, turning zero, empty or default values into
' database NULL. Every Firebird error is rethrown as ExecuteSqlException, carrying the SQL merged
' with its parameter values, and the write paths dispose their command whatever the outcome.
Imports BriviLio.Valor.Comum
Imports FirebirdSql.Data.FirebirdClient

Public Class CaixaVendaDALFirebird
    Implements ICaixaVenda
    ''' <summary>
    ''' Returns a live FbDataReader built on the caller's connection, so the connection must already
    ''' be open and stay open while the reader is read. The command is not disposed here, and no
    ''' transaction is set on it.
    ''' </summary>
    Private Function _consultar(ByRef Conexao As FbConnection, ByRef CodCxVendas As Integer) As FbDataReader Implements ICaixaVenda._consultar
        Dim strSQL As String = CaixaVendaDALSQLFirebird._consultarSQL(CodCxVendas)
        Dim comando As New FbCommand(strSQL, Conexao)
        ' The parameter is bound only for a nonzero code. For example, CodCxVendas = 0 runs the
        ' text from _consultarSQL(0) with no parameters, so that text must not contain
        ' @CodCxVendas.
        If CodCxVendas <> 0 Then
            With comando
                .Parameters.Add("@CodCxVendas", SqlDbType.Int)
                .Parameters("@CodCxVendas").Value = CodCxVendas
            End With
        End If

        Try
            Return comando.ExecuteReader()
        Catch exc As FbException
            ' Wraps the provider error with the SQL text and its bound values, so a failed query
            ' can be read from the exception alone.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, exc), exc)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the value object inside the caller's transaction. Every parameter is
    ''' filled, either with a value or with DBNull, before the single ExecuteNonQuery.
    ''' </summary>
    Private Sub _incluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef CaixaVendaIntegracaoVO As CaixaVendaIntegracaoVO) Implements ICaixaVenda._incluir
        Dim comando As FbCommand = _consultarComandoIncluir(Conexao)
        With CaixaVendaIntegracaoVO
            ' Zero is treated as "no value" and stored as NULL, so a record whose code really is 0
            ' cannot be written with that code.
            If .CodCXVendas <> 0 Then
                comando.Parameters.Item("@CODCXVENDAS").Value = .CodCXVendas
            Else
                comando.Parameters.Item("@CODCXVENDAS").Value = Convert.DBNull
            End If

            If .NroPDV <> 0 Then
                comando.Parameters.Item("@NROPDV").Value = .NroPDV
            Else
                comando.Parameters.Item("@NROPDV").Value = Convert.DBNull
            End If

            ' For a Date, Nothing is the default date (1 January of year 1). That value is sent as
            ' NULL, and any other date is passed through.
            If .Data <> Nothing Then
                comando.Parameters.Item("@DATA").Value = .Data
            Else
                comando.Parameters.Item("@DATA").Value = Convert.DBNull
            End If

            If .CodOperadora <> String.Empty Then
                comando.Parameters.Item("@CODOPERADORA").Value = .CodOperadora
            Else
                comando.Parameters.Item("@CODOPERADORA").Value = Convert.DBNull
            End If

            If .NroPedido <> String.Empty Then
                comando.Parameters.Item("@NROPEDIDO").Value = .NroPedido
                ' Only reports a short order number on the debug output, and only in builds where
                ' Debug is active. The value is still written as given.
                If .NroPedido.Length < 14 Then
                    System.Diagnostics.Debug.WriteLine("NroPedido com menos de 14 caracteres: " & .NroPedido)
                End If
            Else
                comando.Parameters.Item("@NROPEDIDO").Value = Convert.DBNull
            End If

            If .Operacao <> String.Empty Then
                comando.Parameters.Item("@OPERACAO").Value = .Operacao
            Else
                comando.Parameters.Item("@OPERACAO").Value = Convert.DBNull
            End If

            If .DebitoCredito <> String.Empty Then
                comando.Parameters.Item("@DEBITO_CREDITO").Value = .DebitoCredito
            Else
                comando.Parameters.Item("@DEBITO_CREDITO").Value = Convert.DBNull
            End If

            ' Comparing a number with Nothing compares it with zero, so a Valor of 0 is stored as
            ' NULL rather than 0. The same holds for Troco, Coo, Gnf, IdEmpresa and GT below.
            If .Valor <> Nothing Then
                comando.Parameters.Item("@VALOR").Value = .Valor
            Else
                comando.Parameters.Item("@VALOR").Value = Convert.DBNull
            End If

            If .Troco <> Nothing Then
                comando.Parameters.Item("@TROCO").Value = .Troco
            Else
                comando.Parameters.Item("@TROCO").Value = Convert.DBNull
            End If

            If .Coo <> Nothing Then
                comando.Parameters.Item("@COO").Value = .Coo
            Else
                comando.Parameters.Item("@COO").Value = Convert.DBNull
            End If

            If .Gnf <> Nothing Then
                comando.Parameters.Item("@GNF").Value = .Gnf
            Else
                comando.Parameters.Item("@GNF").Value = Convert.DBNull
            End If

            If .IdEmpresa <> Nothing Then
                comando.Parameters.Item("@IDEMPRESA").Value = .IdEmpresa
            Else
                comando.Parameters.Item("@IDEMPRESA").Value = Convert.DBNull
            End If

            If .GT <> Nothing Then
                comando.Parameters.Item("@GT").Value = .GT
            Else
                comando.Parameters.Item("@GT").Value = Convert.DBNull
            End If

            ' The @CHAVE parameter is declared VarChar of size 14.
            If .Chave <> String.Empty Then
                comando.Parameters.Item("@CHAVE").Value = .Chave
            Else
                ' On insert, an empty key is written as a single space, not NULL. The update path
                ' below writes NULL in the same case, so the two paths leave different values for
                ' an empty key.
                comando.Parameters.Item("@CHAVE").Value = " "
            End If
        End With
        Try
            ' The transaction is attached just before running, so the insert commits or rolls back
            ' with the rest of the caller's work.
            comando.Transaction = FbTransacao
            comando.ExecuteNonQuery()
        Catch exc As FbException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, exc), exc)
        Catch ex As Exception
            Throw ex
        Finally
            ' Disposes the command on success and on error alike. The connection and the
            ' transaction belong to the caller and are left open.
            comando.Dispose()
        End Try
    End Sub
    Private Sub _alterar(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef CaixaVendaIntegracaoVO As CaixaVendaIntegracaoVO) Implements ICaixaVenda._alterar
        Dim comando As FbCommand = _consultarComandoAtualizar(Conexao)
        With CaixaVendaIntegracaoVO
            If .CodCXVendas <> 0 Then
                comando.Parameters.Item("@CODCXVENDAS").Value = .CodCXVendas
            Else
                comando.Parameters.Item("@CODCXVENDAS").Value = Convert.DBNull
            End If

            If .NroPDV <> 0 Then
                comando.Parameters.Item("@NROPDV").Value = .NroPDV
            Else
                comando.Parameters.Item("@NROPDV").Value = Convert.DBNull
            End If

            If .Data <> Nothing Then
                comando.Parameters.Item("@DATA").Value = .Data
            Else
                comando.Parameters.Item("@DATA").Value = Convert.DBNull
            End If

            If .CodOperadora <> String.Empty Then
                comando.Parameters.Item("@CODOPERADORA").Value = .CodOperadora
            Else
                comando.Parameters.Item("@CODOPERADORA").Value = Convert.DBNull
            End If

            ' Unlike the insert path, this path writes no debug message for an order number
            ' shorter than 14 characters.
            If .NroPedido <> String.Empty Then
                comando.Parameters.Item("@NROPEDIDO").Value = .NroPedido
            Else
                comando.Parameters.Item("@NROPEDIDO").Value = Convert.DBNull
            End If

            If .Operacao <> String.Empty Then
                comando.Parameters.Item("@OPERACAO").Value = .Operacao
            Else
                comando.Parameters.Item("@OPERACAO").Value = Convert.DBNull
            End If

            If .DebitoCredito <> String.Empty Then
                comando.Parameters.Item("@DEBITO_CREDITO").Value = .DebitoCredito
            Else
                comando.Parameters.Item("@DEBITO_CREDITO").Value = Convert.DBNull
            End If

            If .Valor <> Nothing Then
                comando.Parameters.Item("@VALOR").Value = .Valor
            Else
                comando.Parameters.Item("@VALOR").Value = Convert.DBNull
            End If

            If .Troco <> Nothing Then
                comando.Parameters.Item("@TROCO").Value = .Troco
            Else
                comando.Parameters.Item("@TROCO").Value = Convert.DBNull
            End If

            If .Coo <> Nothing Then
                comando.Parameters.Item("@COO").Value = .Coo
            Else
                comando.Parameters.Item("@COO").Value = Convert.DBNull
            End If

            If .Gnf <> Nothing Then
                comando.Parameters.Item("@GNF").Value = .Gnf
            Else
                comando.Parameters.Item("@GNF").Value = Convert.DBNull
            End If

            If .IdEmpresa <> Nothing Then
                comando.Parameters.Item("@IDEMPRESA").Value = .IdEmpresa
            Else
                comando.Parameters.Item("@IDEMPRESA").Value = Convert.DBNull
            End If

            If .GT <> Nothing Then
                comando.Parameters.Item("@GT").Value = .GT
            Else
                comando.Parameters.Item("@GT").Value = Convert.DBNull
            End If

            ' Here an empty key becomes NULL, whereas _incluir stores a single space.
            If .Chave <> String.Empty Then
                comando.Parameters.Item("@CHAVE").Value = .Chave
            Else
                comando.Parameters.Item("@CHAVE").Value = Convert.DBNull
            End If
        End With
        Try
            comando.Transaction = FbTransacao
            comando.ExecuteNonQuery()
        Catch exc As FbException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, exc), exc)
        Catch ex As Exception
            Throw ex
        Finally
            comando.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes within the caller's transaction, building the command first and then binding the
    ''' code as its value.
    ''' </summary>
    Private Sub _excluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef CodCxVendas As Integer) Implements ICaixaVenda._excluir
        Dim comando As FbCommand = _consultarComandoExcluir(Conexao, CodCxVendas)
        ' The builder declared this parameter as "@CODCXVENDAS". The lookup here uses the
        ' mixed-case name "@CodCxVendas", so it relies on the provider matching parameter names in
        ' the way it needs.
        comando.Parameters("@CodCxVendas").Value = CodCxVendas

        Try
            comando.Transaction = FbTransacao
            comando.ExecuteNonQuery()
        Catch exc As FbException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, exc), exc)
        Catch ex As Exception
            Throw ex
        Finally
            comando.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Creates an insert command with parameters declared but not valued. The callers must set
    ''' every one before executing. Each name has to match a placeholder in the text from
    ''' _consultarSQLInsert.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef Conexao As FbConnection) As FbCommand
        Dim Comando As FbCommand
        Dim sSql As String = CaixaVendaDALSQLFirebird._consultarSQLInsert()
        Comando = New FbCommand(sSql, Conexao)
        ' Each Add gives the parameter name, the Firebird type, the size and the source column
        ' name. For example, NROPEDIDO accepts up to 20 characters and DEBITO_CREDITO a single
        ' character.
        Comando.Parameters.Add("@CODCXVENDAS", FbDbType.Integer, 10, "CODCXVENDAS")
        Comando.Parameters.Add("@NROPDV", FbDbType.Integer, 10, "NROPDV")
        Comando.Parameters.Add("@DATA", FbDbType.TimeStamp, 15, "DATA")
        Comando.Parameters.Add("@CODOPERADORA", FbDbType.Integer, 10, "CODOPERADORA")
        Comando.Parameters.Add("@NROPEDIDO", FbDbType.VarChar, 20, "NROPEDIDO")
        Comando.Parameters.Add("@OPERACAO", FbDbType.VarChar, 30, "OPERACAO")
        Comando.Parameters.Add("@DEBITO_CREDITO", FbDbType.VarChar, 1, "DEBITO_CREDITO")
        Comando.Parameters.Add("@VALOR", FbDbType.Decimal, 15, "VALOR")
        Comando.Parameters.Add("@TROCO", FbDbType.Decimal, 15, "TROCO")
        Comando.Parameters.Add("@COO", FbDbType.Integer, 10, "COO")
        Comando.Parameters.Add("@GNF", FbDbType.Integer, 10, "GNF")
        Comando.Parameters.Add("@IDEMPRESA", FbDbType.Integer, 10, "IDEMPRESA")
        Comando.Parameters.Add("@GT", FbDbType.Decimal, 15, "GT")
        Comando.Parameters.Add("@CHAVE", FbDbType.VarChar, 14, "CHAVE")
        Return Comando
    End Function

    ''' <summary>
    ''' Declares exactly the same fourteen parameters as the insert builder. A column added to one
    ''' statement has to be added here, in the builder above, and in both mapping blocks.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef Conexao As FbConnection) As FbCommand
        Dim Comando As FbCommand
        Dim sSql As String = CaixaVendaDALSQLFirebird._consultarSQLUpdate()
        Comando = New FbCommand(sSql, Conexao)
        Comando.Parameters.Add("@CODCXVENDAS", FbDbType.Integer, 10, "CODCXVENDAS")
        Comando.Parameters.Add("@NROPDV", FbDbType.Integer, 10, "NROPDV")
        Comando.Parameters.Add("@DATA", FbDbType.TimeStamp, 15, "DATA")
        Comando.Parameters.Add("@CODOPERADORA", FbDbType.Integer, 10, "CODOPERADORA")
        Comando.Parameters.Add("@NROPEDIDO", FbDbType.VarChar, 20, "NROPEDIDO")
        Comando.Parameters.Add("@OPERACAO", FbDbType.VarChar, 30, "OPERACAO")
        Comando.Parameters.Add("@DEBITO_CREDITO", FbDbType.VarChar, 1, "DEBITO_CREDITO")
        Comando.Parameters.Add("@VALOR", FbDbType.Decimal, 15, "VALOR")
        Comando.Parameters.Add("@TROCO", FbDbType.Decimal, 15, "TROCO")
        Comando.Parameters.Add("@COO", FbDbType.Integer, 10, "COO")
        Comando.Parameters.Add("@GNF", FbDbType.Integer, 10, "GNF")
        Comando.Parameters.Add("@IDEMPRESA", FbDbType.Integer, 10, "IDEMPRESA")
        Comando.Parameters.Add("@GT", FbDbType.Decimal, 15, "GT")
        Comando.Parameters.Add("@CHAVE", FbDbType.VarChar, 14, "CHAVE")
        Return Comando
    End Function

    ''' <summary>
    ''' The CodCxVendas argument is not used while building. Its value is bound afterwards by
    ''' _excluir.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef Conexao As FbConnection, ByRef CodCxVendas As Integer) As FbCommand
        Dim Comando As FbCommand
        Dim sSql As String = CaixaVendaDALSQLFirebird._consultarSQLDelete()
        Comando = New FbCommand(sSql, Conexao)
        ' Declared with a SqlDbType rather than an FbDbType, unlike the parameters in the other
        ' builders. The value itself is assigned later by the caller.
        Comando.Parameters.Add("@CODCXVENDAS", SqlDbType.Int, 10, "CODCXVENDAS")
        Return Comando
    End Function
End Class
