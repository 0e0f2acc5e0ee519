' Reads and writes LogSitefPos records, and rows of POS transactions keyed by user and
' identification, in SQL Server through ADO.NET SqlClient, as the ILogSitefPosDAL implementation.
' Each method takes the open connection from BDados.Conexao, casts it to SqlConnection, gets its
' SQL text from LogSitefPosDALSQL, binds parameters and runs the command. Queries return readers,
' and existence, identifier and checksum queries return scalars. Insert and update fill commands
' whose parameter lists the private factory methods at the end declare in advance. Any
' SqlException reaches the caller wrapped in ExecuteSqlException, and the caller keeps ownership
' of the connection and of any reader returned.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Holds no fields, so instances share no state. Each call builds a new command on the connection
''' it is given, and every interface method is private except _excluirTransacaoPosSitef.
''' </summary>
Public Class LogSitefPosDALSqlServer
    Implements ILogSitefPosDAL

    ''' <summary>
    ''' Returns an open reader over the matching rows, filtered by whichever of the two values is
    ''' nonzero. The caller must close the reader. Until then the connection cannot run another
    ''' command unless multiple active result sets are enabled.
    ''' </summary>
    Private Function ILogSitefPosDAL__consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoLogSitefPos As Integer = 0) As DbDataReader Implements ILogSitefPosDAL._consultar
        ' The builder gets the same two values used below to decide which parameters to add. Every
        ' placeholder in its text needs a matching parameter, or the server rejects the batch and
        ' the failure surfaces as ExecuteSqlException.
        Dim SQLString As String = LogSitefPosDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoLogSitefPos)

        ' Cria o comando
        Dim cmd As New SqlCommand(SQLString, DirectCast(BDados.Conexao, SqlConnection))

        'Cd_PessoaUsuaria
        If CdPessoaUsuaria <> 0 Then
            ' Zero means "not given". With CdPessoaUsuaria = 0 no @CdPessoaUsuaria is added, so
            ' the SQL text must not reference it in that case.
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        'No_LogSitefPos
        If NoLogSitefPos <> 0 Then
            ' Same rule for the log number: for example, NoLogSitefPos = 7 adds @NoLogSitefPos =
            ' 7, and 0 adds nothing.
            With cmd
                .Parameters.Add("@NoLogSitefPos", SqlDbType.Int)
                .Parameters("@NoLogSitefPos").Value = NoLogSitefPos
            End With
        End If

        Try 'tenta consultar
            ' The reader is opened with default behaviour, so closing it does not close the
            ' connection, which stays under the caller's control.
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            ' Rewraps a server error as ExecuteSqlException, with a message built from the command
            ' and the error and the original SqlException kept as the inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            ' Non-SQL failures pass on as they are, for example InvalidOperationException when the
            ' connection is closed or already busy with an open reader.
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Works like consultar but takes both keys ByRef. Neither is reassigned here, so the caller's
    ''' variables come back unchanged. A zero key still drops its parameter rather than being sent
    ''' as 0.
    ''' </summary>
    Private Function ILogSitefPosDAL__obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogSitefPos As Integer) As DbDataReader Implements ILogSitefPosDAL._obter
        ' Uses the obter SQL text from the builder. Parameter names here use no underscore
        ' (@CdPessoaUsuaria), unlike the insert, update and delete commands (@Cd_PessoaUsuaria).
        Dim SQLString As String = LogSitefPosDALSQL._obterSQLSelect(CdPessoaUsuaria, NoLogSitefPos)

        ' Cria o comando
        Dim cmd As New SqlCommand(SQLString, DirectCast(BDados.Conexao, SqlConnection))

        'Cd_PessoaUsuaria
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        'No_LogSitefPos
        If NoLogSitefPos <> 0 Then
            With cmd
                .Parameters.Add("@NoLogSitefPos", SqlDbType.Int)
                .Parameters("@NoLogSitefPos").Value = NoLogSitefPos
            End With
        End If

        Try 'tenta consultar
            ' Returns the open reader; as with consultar, the caller must close it.
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Copies every field of the business object into the parameters already declared on the insert
    ''' command, then runs it. Three null rules apply: a string that is Nothing is sent as an empty
    ''' string, an Integer key or number that is 0 is sent as NULL, and other values are sent as
    ''' NULL only when IsDBNull reports DBNull.
    ''' </summary>
    Private Sub ILogSitefPosDAL__incluir(ByRef BDados As BancoDeDados, ByRef LogSitefPosBO As LogSitefPosBO) Implements ILogSitefPosDAL._incluir
        ' The factory declares every parameter named below with type and size but no value. A name
        ' set here that the factory lacks makes the collection indexer throw before anything
        ' executes.
        Dim cmd As DbCommand = Me._consultarComandoIncluir(BDados.Conexao)

        ' LogSitefPosBO is passed ByRef but only read inside this block, so the caller's reference
        ' is not replaced.
        With LogSitefPosBO

            ' A missing BANDEIRA is stored as '' rather than NULL, so readers looking for absent
            ' values must test for the empty string. The same holds for every string field below.
            If Not .BANDEIRA Is Nothing Then
                cmd.Parameters("@BANDEIRA").Value = .BANDEIRA
            Else
                cmd.Parameters("@BANDEIRA").Value = String.Empty
            End If

            ' A user code of 0 becomes NULL. For example, CdPessoaUsuaria = 12 is sent as 12,
            ' while 0 is sent as DBNull.
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not .CODAUTORIZACAO Is Nothing Then
                cmd.Parameters("@COD_AUTORIZACAO").Value = .CODAUTORIZACAO
            Else
                cmd.Parameters("@COD_AUTORIZACAO").Value = String.Empty
            End If

            If Not .CODCLIENTE Is Nothing Then
                cmd.Parameters("@COD_CLIENTE").Value = .CODCLIENTE
            Else
                cmd.Parameters("@COD_CLIENTE").Value = String.Empty
            End If

            If Not .CODRESP Is Nothing Then
                cmd.Parameters("@CODRESP").Value = .CODRESP
            Else
                cmd.Parameters("@CODRESP").Value = String.Empty
            End If

            If Not .CODTRANS Is Nothing Then
                cmd.Parameters("@CODTRANS").Value = .CODTRANS
            Else
                cmd.Parameters("@CODTRANS").Value = String.Empty
            End If

            If Not .COMPCUPOMFISCAL Is Nothing Then
                cmd.Parameters("@COMP_CUPOM_FISCAL").Value = .COMPCUPOMFISCAL
            Else
                cmd.Parameters("@COMP_CUPOM_FISCAL").Value = String.Empty
            End If

            If Not .COMPDATAFISCAL Is Nothing Then
                cmd.Parameters("@COMP_DATA_FISCAL").Value = .COMPDATAFISCAL
            Else
                cmd.Parameters("@COMP_DATA_FISCAL").Value = String.Empty
            End If

            If Not .COMPHORAFISCAL Is Nothing Then
                cmd.Parameters("@COMP_HORA_FISCAL").Value = .COMPHORAFISCAL
            Else
                cmd.Parameters("@COMP_HORA_FISCAL").Value = String.Empty
            End If

            If Not .DATAHORASITEF Is Nothing Then
                cmd.Parameters("@DATAHORA_SITEF").Value = .DATAHORASITEF
            Else
                cmd.Parameters("@DATAHORA_SITEF").Value = String.Empty
            End If

            If Not .EMPRESA Is Nothing Then
                cmd.Parameters("@EMPRESA").Value = .EMPRESA
            Else
                cmd.Parameters("@EMPRESA").Value = String.Empty
            End If

            ' Only a value that is DBNull itself goes out as NULL; any other value, including
            ' False or 0, is sent as given.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            ' MOD_TRN follows the IsDBNull rule, so a stored 0 reaches the database as 0, not
            ' NULL.
            If Not IsDBNull(.MODTRN) Then
                cmd.Parameters("@MOD_TRN").Value = .MODTRN
            Else
                cmd.Parameters("@MOD_TRN").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoBDFezAtualizacao) Then
                cmd.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                cmd.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If

            ' The log number follows the zero-to-NULL rule, so an object whose NoLogSitefPos was
            ' never set inserts NULL in that column.
            If .NoLogSitefPos <> 0 Then
                cmd.Parameters("@No_LogSitefPos").Value = .NoLogSitefPos
            Else
                cmd.Parameters("@No_LogSitefPos").Value = Convert.DBNull
            End If

            ' NoTransacaoTEF uses the same rule: 0 becomes NULL and any other value is sent
            ' unchanged.
            If .NoTransacaoTEF <> 0 Then
                cmd.Parameters("@No_TransacaoTEF").Value = .NoTransacaoTEF
            Else
                cmd.Parameters("@No_TransacaoTEF").Value = Convert.DBNull
            End If

            If Not .NOMEPORTADOR Is Nothing Then
                cmd.Parameters("@NOME_PORTADOR").Value = .NOMEPORTADOR
            Else
                cmd.Parameters("@NOME_PORTADOR").Value = String.Empty
            End If

            If Not .NSUHOST Is Nothing Then
                cmd.Parameters("@NSU_HOST").Value = .NSUHOST
            Else
                cmd.Parameters("@NSU_HOST").Value = String.Empty
            End If

            If Not .NSUHOSTDIGITADO Is Nothing Then
                cmd.Parameters("@NSU_HOST_DIGITADO").Value = .NSUHOSTDIGITADO
            Else
                cmd.Parameters("@NSU_HOST_DIGITADO").Value = String.Empty
            End If

            If Not .NSUHOSTRECARGA Is Nothing Then
                cmd.Parameters("@NSU_HOST_RECARGA").Value = .NSUHOSTRECARGA
            Else
                cmd.Parameters("@NSU_HOST_RECARGA").Value = String.Empty
            End If

            If Not .NSUSITEF Is Nothing Then
                cmd.Parameters("@NSU_SITEF").Value = .NSUSITEF
            Else
                cmd.Parameters("@NSU_SITEF").Value = String.Empty
            End If

            If Not .NSUSITEFRECARGA Is Nothing Then
                cmd.Parameters("@NSU_SITEF_RECARGA").Value = .NSUSITEFRECARGA
            Else
                cmd.Parameters("@NSU_SITEF_RECARGA").Value = String.Empty
            End If

            ' The installment count follows the IsDBNull rule, so 0 installments are stored as 0.
            If Not IsDBNull(.NUMPARC) Then
                cmd.Parameters("@NUM_PARC").Value = .NUMPARC
            Else
                cmd.Parameters("@NUM_PARC").Value = Convert.DBNull
            End If

            If Not .PANCARTAOMASCARADO Is Nothing Then
                cmd.Parameters("@PAN_CARTAO_MASCARADO").Value = .PANCARTAOMASCARADO
            Else
                cmd.Parameters("@PAN_CARTAO_MASCARADO").Value = String.Empty
            End If

            If Not .REDEAUT Is Nothing Then
                cmd.Parameters("@REDE_AUT").Value = .REDEAUT
            Else
                cmd.Parameters("@REDE_AUT").Value = String.Empty
            End If

            ' REENVIO is sent unchanged unless it holds DBNull.
            If Not IsDBNull(.REENVIO) Then
                cmd.Parameters("@REENVIO").Value = .REENVIO
            Else
                cmd.Parameters("@REENVIO").Value = Convert.DBNull
            End If

            If Not .SUBNOMEFANTASIA Is Nothing Then
                cmd.Parameters("@SUB_NOME_FANTASIA").Value = .SUBNOMEFANTASIA
            Else
                cmd.Parameters("@SUB_NOME_FANTASIA").Value = String.Empty
            End If

            If Not .TERMINAL Is Nothing Then
                cmd.Parameters("@TERMINAL").Value = .TERMINAL
            Else
                cmd.Parameters("@TERMINAL").Value = String.Empty
            End If

            If Not .TIPOPARC Is Nothing Then
                cmd.Parameters("@TIPO_PARC").Value = .TIPOPARC
            Else
                cmd.Parameters("@TIPO_PARC").Value = String.Empty
            End If

            If Not IsDBNull(.TIPOTRN) Then
                cmd.Parameters("@TIPO_TRN").Value = .TIPOTRN
            Else
                cmd.Parameters("@TIPO_TRN").Value = Convert.DBNull
            End If

            ' VALOR goes to a Decimal parameter; the value is sent unchanged unless it is DBNull.
            If Not IsDBNull(.VALOR) Then
                cmd.Parameters("@VALOR").Value = .VALOR
            Else
                cmd.Parameters("@VALOR").Value = Convert.DBNull
            End If

            If Not .VENCIMENTOCARTAO Is Nothing Then
                cmd.Parameters("@VENCIMENTO_CARTAO").Value = .VENCIMENTOCARTAO
            Else
                cmd.Parameters("@VENCIMENTO_CARTAO").Value = String.Empty
            End If

            ' The change amount VLTROCO uses the same Decimal and DBNull handling as VALOR.
            If Not IsDBNull(.VLTROCO) Then
                cmd.Parameters("@VLTROCO").Value = .VLTROCO
            Else
                cmd.Parameters("@VLTROCO").Value = Convert.DBNull
            End If

        End With

        Try
            ' The affected-row count is discarded, so a statement that inserts nothing still
            ' returns normally.
            cmd.ExecuteNonQuery() ' Executa o comando
        Catch ex As SqlException
            ' Wraps server errors, such as key or constraint violations, in ExecuteSqlException
            ' with the original as the inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Mirrors incluir field for field on the update command. Any field added to one mapping needs
    ''' the same change in the other and in both factory methods.
    ''' </summary>
    Private Sub ILogSitefPosDAL__alterar(ByRef BDados As BancoDeDados, ByRef LogSitefPosBO As LogSitefPosBO) Implements ILogSitefPosDAL._alterar
        ' The update factory declares the same parameter names as the insert factory, so each
        ' assignment below finds its parameter.
        Dim cmd As DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)

        With LogSitefPosBO

            ' As in the insert, a Nothing string is written as '', so an update overwrites a
            ' stored value with the empty string, not NULL.
            If Not .BANDEIRA Is Nothing Then
                cmd.Parameters("@BANDEIRA").Value = .BANDEIRA
            Else
                cmd.Parameters("@BANDEIRA").Value = String.Empty
            End If

            ' CdPessoaUsuaria = 0 is sent as NULL here as well. The builder's update text decides
            ' whether this value selects the row or is only written.
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not .CODAUTORIZACAO Is Nothing Then
                cmd.Parameters("@COD_AUTORIZACAO").Value = .CODAUTORIZACAO
            Else
                cmd.Parameters("@COD_AUTORIZACAO").Value = String.Empty
            End If

            If Not .CODCLIENTE Is Nothing Then
                cmd.Parameters("@COD_CLIENTE").Value = .CODCLIENTE
            Else
                cmd.Parameters("@COD_CLIENTE").Value = String.Empty
            End If

            If Not .CODRESP Is Nothing Then
                cmd.Parameters("@CODRESP").Value = .CODRESP
            Else
                cmd.Parameters("@CODRESP").Value = String.Empty
            End If

            If Not .CODTRANS Is Nothing Then
                cmd.Parameters("@CODTRANS").Value = .CODTRANS
            Else
                cmd.Parameters("@CODTRANS").Value = String.Empty
            End If

            If Not .COMPCUPOMFISCAL Is Nothing Then
                cmd.Parameters("@COMP_CUPOM_FISCAL").Value = .COMPCUPOMFISCAL
            Else
                cmd.Parameters("@COMP_CUPOM_FISCAL").Value = String.Empty
            End If

            If Not .COMPDATAFISCAL Is Nothing Then
                cmd.Parameters("@COMP_DATA_FISCAL").Value = .COMPDATAFISCAL
            Else
                cmd.Parameters("@COMP_DATA_FISCAL").Value = String.Empty
            End If

            If Not .COMPHORAFISCAL Is Nothing Then
                cmd.Parameters("@COMP_HORA_FISCAL").Value = .COMPHORAFISCAL
            Else
                cmd.Parameters("@COMP_HORA_FISCAL").Value = String.Empty
            End If

            If Not .DATAHORASITEF Is Nothing Then
                cmd.Parameters("@DATAHORA_SITEF").Value = .DATAHORASITEF
            Else
                cmd.Parameters("@DATAHORA_SITEF").Value = String.Empty
            End If

            If Not .EMPRESA Is Nothing Then
                cmd.Parameters("@EMPRESA").Value = .EMPRESA
            Else
                cmd.Parameters("@EMPRESA").Value = String.Empty
            End If

            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.MODTRN) Then
                cmd.Parameters("@MOD_TRN").Value = .MODTRN
            Else
                cmd.Parameters("@MOD_TRN").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoBDFezAtualizacao) Then
                cmd.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                cmd.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If

            ' The log number follows the same zero-to-NULL rule as in the insert.
            If .NoLogSitefPos <> 0 Then
                cmd.Parameters("@No_LogSitefPos").Value = .NoLogSitefPos
            Else
                cmd.Parameters("@No_LogSitefPos").Value = Convert.DBNull
            End If

            If .NoTransacaoTEF <> 0 Then
                cmd.Parameters("@No_TransacaoTEF").Value = .NoTransacaoTEF
            Else
                cmd.Parameters("@No_TransacaoTEF").Value = Convert.DBNull
            End If

            If Not .NOMEPORTADOR Is Nothing Then
                cmd.Parameters("@NOME_PORTADOR").Value = .NOMEPORTADOR
            Else
                cmd.Parameters("@NOME_PORTADOR").Value = String.Empty
            End If

            If Not .NSUHOST Is Nothing Then
                cmd.Parameters("@NSU_HOST").Value = .NSUHOST
            Else
                cmd.Parameters("@NSU_HOST").Value = String.Empty
            End If

            If Not .NSUHOSTDIGITADO Is Nothing Then
                cmd.Parameters("@NSU_HOST_DIGITADO").Value = .NSUHOSTDIGITADO
            Else
                cmd.Parameters("@NSU_HOST_DIGITADO").Value = String.Empty
            End If

            If Not .NSUHOSTRECARGA Is Nothing Then
                cmd.Parameters("@NSU_HOST_RECARGA").Value = .NSUHOSTRECARGA
            Else
                cmd.Parameters("@NSU_HOST_RECARGA").Value = String.Empty
            End If

            If Not .NSUSITEF Is Nothing Then
                cmd.Parameters("@NSU_SITEF").Value = .NSUSITEF
            Else
                cmd.Parameters("@NSU_SITEF").Value = String.Empty
            End If

            If Not .NSUSITEFRECARGA Is Nothing Then
                cmd.Parameters("@NSU_SITEF_RECARGA").Value = .NSUSITEFRECARGA
            Else
                cmd.Parameters("@NSU_SITEF_RECARGA").Value = String.Empty
            End If

            If Not IsDBNull(.NUMPARC) Then
                cmd.Parameters("@NUM_PARC").Value = .NUMPARC
            Else
                cmd.Parameters("@NUM_PARC").Value = Convert.DBNull
            End If

            If Not .PANCARTAOMASCARADO Is Nothing Then
                cmd.Parameters("@PAN_CARTAO_MASCARADO").Value = .PANCARTAOMASCARADO
            Else
                cmd.Parameters("@PAN_CARTAO_MASCARADO").Value = String.Empty
            End If

            If Not .REDEAUT Is Nothing Then
                cmd.Parameters("@REDE_AUT").Value = .REDEAUT
            Else
                cmd.Parameters("@REDE_AUT").Value = String.Empty
            End If

            If Not IsDBNull(.REENVIO) Then
                cmd.Parameters("@REENVIO").Value = .REENVIO
            Else
                cmd.Parameters("@REENVIO").Value = Convert.DBNull
            End If

            If Not .SUBNOMEFANTASIA Is Nothing Then
                cmd.Parameters("@SUB_NOME_FANTASIA").Value = .SUBNOMEFANTASIA
            Else
                cmd.Parameters("@SUB_NOME_FANTASIA").Value = String.Empty
            End If

            If Not .TERMINAL Is Nothing Then
                cmd.Parameters("@TERMINAL").Value = .TERMINAL
            Else
                cmd.Parameters("@TERMINAL").Value = String.Empty
            End If

            If Not .TIPOPARC Is Nothing Then
                cmd.Parameters("@TIPO_PARC").Value = .TIPOPARC
            Else
                cmd.Parameters("@TIPO_PARC").Value = String.Empty
            End If

            If Not IsDBNull(.TIPOTRN) Then
                cmd.Parameters("@TIPO_TRN").Value = .TIPOTRN
            Else
                cmd.Parameters("@TIPO_TRN").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VALOR) Then
                cmd.Parameters("@VALOR").Value = .VALOR
            Else
                cmd.Parameters("@VALOR").Value = Convert.DBNull
            End If

            If Not .VENCIMENTOCARTAO Is Nothing Then
                cmd.Parameters("@VENCIMENTO_CARTAO").Value = .VENCIMENTOCARTAO
            Else
                cmd.Parameters("@VENCIMENTO_CARTAO").Value = String.Empty
            End If

            If Not IsDBNull(.VLTROCO) Then
                cmd.Parameters("@VLTROCO").Value = .VLTROCO
            Else
                cmd.Parameters("@VLTROCO").Value = Convert.DBNull
            End If

        End With

        Try
            ' Rows affected are not checked, so an update that matches no row completes without
            ' error.
            cmd.ExecuteNonQuery() ' Executa o comando
        Catch ex As SqlException
            ' Server errors are rewrapped the same way as in the other methods.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Deletes one record by both keys. The keys are assigned directly below with no zero check, so
    ''' 0 is sent as 0, unlike the insert and update mappings, which turn 0 into NULL.
    ''' </summary>
    Private Sub ILogSitefPosDAL__excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogSitefPos As Integer) Implements ILogSitefPosDAL._excluir
        ' The factory returns the delete command with both key parameters declared but empty; the
        ' next two lines give them values.
        Dim cmd As DbCommand = Me._consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoLogSitefPos)

        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters("@No_LogSitefPos").Value = NoLogSitefPos

        Try
            ' The affected-row count is ignored, so deleting a record that does not exist is
            ' silent.
            cmd.ExecuteNonQuery() ' Executa o comando
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Returns True when the builder's existence query yields a non-empty scalar. Zero keys drop
    ''' their parameters, as in consultar.
    ''' </summary>
    Private Function ILogSitefPosDAL__existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogSitefPos As Integer) As Boolean Implements ILogSitefPosDAL._existe
        ' The builder gets the same keys as the parameter checks below, so its placeholders match
        ' the parameters that are actually added.
        Dim SQLString As String = LogSitefPosDALSQL._existeSQLSelect(CdPessoaUsuaria, NoLogSitefPos)

        ' Cria o comando
        Dim cmd As New SqlCommand(SQLString, DirectCast(BDados.Conexao, SqlConnection))

        'Cd_PessoaUsuaria
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        'No_LogSitefPos
        If NoLogSitefPos <> 0 Then
            With cmd
                .Parameters.Add("@NoLogSitefPos", SqlDbType.Int)
                .Parameters("@NoLogSitefPos").Value = NoLogSitefPos
            End With
        End If

        Try 'tenta consultar
            ' The scalar is converted to String implicitly. A query with no rows yields Nothing
            ' from ExecuteScalar.
            Dim Retorno As String = cmd.ExecuteScalar()
            ' VB compares Nothing as equal to "", so no row gives False. A scalar of 1 becomes
            ' "1", which is not "", so the method returns True.
            If Retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Returns the number produced by the builder's identifier query, converted with CInt. For
    ''' example, a scalar of 57 returns 57, and Nothing from an empty result becomes 0.
    ''' </summary>
    Private Function ILogSitefPosDAL__consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILogSitefPosDAL._consultarIdentificador
        Dim SQLString As String = LogSitefPosDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As New SqlCommand(SQLString, DirectCast(BDados.Conexao, SqlConnection))
        Try
            ' CInt converts whatever numeric type the query returns, such as a bigint or decimal,
            ' and throws OverflowException if the value exceeds the Integer range.
            Return CInt(cmd.ExecuteScalar())

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Returns the checksum number for a record, with 0 when the query returns DBNull. Zero keys
    ''' drop their parameters, as in consultar.
    ''' </summary>
    Private Function ILogSitefPosDAL__obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogSitefPos As Integer) As Integer Implements ILogSitefPosDAL._obterNoCheckSum
        Dim SQLString As String = LogSitefPosDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoLogSitefPos)

        ' Cria o comando
        Dim cmd As New SqlCommand(SQLString, DirectCast(BDados.Conexao, SqlConnection))

        'Cd_PessoaUsuaria
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        'No_LogSitefPos
        If NoLogSitefPos <> 0 Then
            With cmd
                .Parameters.Add("@NoLogSitefPos", SqlDbType.Int)
                .Parameters("@NoLogSitefPos").Value = NoLogSitefPos
            End With
        End If

        Try 'tenta consultar
            ' ExecuteScalar runs here to test for DBNull and runs again on the next line to fetch
            ' the value, so each call reaches the server twice.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            End If
            ' The Object result is converted to Integer on return. Nothing, which comes back when
            ' no row matches, becomes 0, the same result as DBNull.
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Verificação se existe transação POS para o usuário e a identificação informados
    ''' </summary>
    Private Function ILogSitefPosDAL__existeTransacaoPosSitef(BDados As Object, CdPessoaUsuaria As Object, DsIdentificacao As Object) As Boolean Implements ILogSitefPosDAL._existeTransacaoPosSitef
        ' The parameters are Object, so BDados.Conexao and the comparisons below are resolved by
        ' late binding at run time. A BDados without a Conexao member fails only when this line
        ' executes.
        Dim SQLString As String = LogSitefPosDALSQL._existeTransacaoPosSitefSQL(CdPessoaUsuaria, DsIdentificacao)

        ' Cria o comando
        Dim cmd As New SqlCommand(SQLString, DirectCast(BDados.Conexao, SqlConnection))

        'Cd_PessoaUsuaria
        If CdPessoaUsuaria <> 0 Then
            ' Names here carry no underscore (@CdPessoaUsuaria, @DsIdentificacao), unlike
            ' obterTransacaoPosSitef, so the builder's text for this query must use these forms.
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'DsIdentificacao
        If DsIdentificacao <> String.Empty Then
            ' Nothing and "" both count as empty in this comparison and add no parameter. Unlike
            ' the sibling methods, the identification is sent without trimming.
            With cmd
                ' With no size given, SqlClient sizes the VarChar parameter from the value's
                ' length.
                .Parameters.Add("@DsIdentificacao", SqlDbType.VarChar)
                .Parameters("@DsIdentificacao").Value = DsIdentificacao
            End With
        End If

        Try 'tenta consultar
            ' Uses the same string test as existe: no row or an empty value gives False, and
            ' anything else gives True.
            Dim Retorno As String = cmd.ExecuteScalar()
            If Retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns an open reader over the POS transaction rows for a user and an identification. The
    ''' caller must close it before reusing the connection.
    ''' </summary>
    Private Function ILogSitefPosDAL__obterTransacaoPosSitef(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DsIdentificacao As String) As DbDataReader Implements ILogSitefPosDAL._obterTransacaoPosSitef
        ' The builder receives the untrimmed DsIdentificacao, while the parameter below carries
        ' the trimmed form.
        Dim SQLString As String = LogSitefPosDALSQL._obterTransacaoPosSitefSQL(CdPessoaUsuaria, DsIdentificacao)

        ' Cria o comando
        Dim cmd As New SqlCommand(SQLString, DirectCast(BDados.Conexao, SqlConnection))

        'Cd_PessoaUsuaria
        If CdPessoaUsuaria <> 0 Then
            ' Parameter names here use underscores, @Cd_PessoaUsuaria and @Ds_Identificacao, and
            ' must match the builder's text.
            With cmd
                .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'Ds_Identificacao
        If DsIdentificacao <> Nothing Then
            ' On a string, "<> Nothing" is true only for a non-empty value. An identification of "
            ' A1 " is sent as "A1", and one made only of spaces passes this test but is sent as
            ' "".
            With cmd
                .Parameters.Add("@Ds_Identificacao", SqlDbType.VarChar)
                .Parameters("@Ds_Identificacao").Value = DsIdentificacao.Trim()
            End With
        End If

        Try 'tenta consultar
            ' The returned reader keeps the connection busy until the caller closes it.
            Return cmd.ExecuteReader()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts a POS transaction row. Each optional argument left at its default of 0 or "" adds no
    ''' parameter, and the builder's text must then omit its placeholder.
    ''' </summary>
    Private Sub ILogSitefPosDAL__incluirTransacaoPosSitef(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DsIdentificacao As String, NoAndamento As Integer, Optional CdAbastecimento As Integer = 0, Optional CdCaixa As Integer = 0, Optional CdFuncionario As Integer = 0, Optional CdTipoRecebimento As Integer = 0, Optional NmTipoRecebimento As String = "", Optional TERMINAL As String = "", Optional NUMEROSERIE As String = "", Optional VERSAOAPL As String = "", Optional MODALIDADEAPL As String = "", Optional NoTransacaoTEF As Integer = 0, Optional CdResgateFidelidadeAdministradora As Integer = 0) Implements ILogSitefPosDAL._incluirTransacaoPosSitef
        ' The builder receives the caller's values except for the last two arguments, which are
        ' passed as 0. Its text is therefore built as if NoTransacaoTEF and
        ' CdResgateFidelidadeAdministradora were absent.
        Dim SQLString As String = LogSitefPosDALSQL._consultarTransacaoPosSitefSqlInsert(CdPessoaUsuaria, DsIdentificacao, NoAndamento, CdAbastecimento, CdCaixa, CdFuncionario, CdTipoRecebimento, NmTipoRecebimento, TERMINAL, NUMEROSERIE, VERSAOAPL, MODALIDADEAPL, 0, 0)

        Dim cmd As New SqlCommand(SQLString, DirectCast(BDados.Conexao, SqlConnection))

        'Cd_PessoaUsuaria
        If CdPessoaUsuaria <> 0 Then
            ' A user code of 0 adds no parameter here, so the text built for that case must not
            ' use @Cd_PessoaUsuaria.
            With cmd
                .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'Ds_Identificacao
        If DsIdentificacao <> Nothing Then
            ' The identification is trimmed before sending, as in obterTransacaoPosSitef.
            With cmd
                .Parameters.Add("@Ds_Identificacao", SqlDbType.VarChar)
                .Parameters("@Ds_Identificacao").Value = DsIdentificacao.Trim()
            End With
        End If

        'No_Andamento
        If NoAndamento <> Nothing Then
            ' On an Integer, "<> Nothing" means "<> 0", so a NoAndamento of 0 adds no
            ' @No_Andamento even though the argument is required.
            With cmd
                .Parameters.Add("@No_Andamento", SqlDbType.Int)
                .Parameters("@No_Andamento").Value = NoAndamento
            End With
        End If

        'Cd_Abastecimento
        If CdAbastecimento <> Nothing Then
            ' The same zero rule covers the abastecimento, caixa and funcionario codes: for
            ' example, CdCaixa = 3 adds @Cd_Caixa = 3, and 0 adds nothing.
            With cmd
                .Parameters.Add("@Cd_Abastecimento", SqlDbType.Int)
                .Parameters("@Cd_Abastecimento").Value = CdAbastecimento
            End With
        End If

        'Cd_Caixa
        If CdCaixa <> Nothing Then
            With cmd
                .Parameters.Add("@Cd_Caixa", SqlDbType.Int)
                .Parameters("@Cd_Caixa").Value = CdCaixa
            End With
        End If

        'Cd_Funcionario
        If CdFuncionario <> Nothing Then
            With cmd
                .Parameters.Add("@Cd_Funcionario", SqlDbType.Int)
                .Parameters("@Cd_Funcionario").Value = CdFuncionario
            End With
        End If

        'Cd_TipoRecebimento
        If CdTipoRecebimento <> Nothing Then
            With cmd
                .Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int)
                .Parameters("@Cd_TipoRecebimento").Value = CdTipoRecebimento
            End With
        End If

        'Nm_TipoRecebimento
        If NmTipoRecebimento <> Nothing Then
            ' NmTipoRecebimento is the one text value sent without Trim, so leading or trailing
            ' spaces reach the database as given.
            With cmd
                .Parameters.Add("@Nm_TipoRecebimento", SqlDbType.VarChar)
                .Parameters("@Nm_TipoRecebimento").Value = NmTipoRecebimento
            End With
        End If

        'TERMINAL
        If TERMINAL <> Nothing Then
            ' TERMINAL, NUMEROSERIE, VERSAOAPL and MODALIDADEAPL are trimmed after the emptiness
            ' test. For example, "  T01 " is sent as "T01", and "   " passes the test but is sent
            ' as "".
            With cmd
                .Parameters.Add("@TERMINAL", SqlDbType.VarChar)
                .Parameters("@TERMINAL").Value = TERMINAL.Trim()
            End With
        End If

        'NUMEROSERIE
        If NUMEROSERIE <> Nothing Then
            With cmd
                .Parameters.Add("@NUMERO_SERIE", SqlDbType.VarChar)
                .Parameters("@NUMERO_SERIE").Value = NUMEROSERIE.Trim()
            End With
        End If

        'VERSAOAPL
        If VERSAOAPL <> Nothing Then
            With cmd
                .Parameters.Add("@VERSAO_APL", SqlDbType.VarChar)
                .Parameters("@VERSAO_APL").Value = VERSAOAPL.Trim()
            End With
        End If

        'MODALIDADEAPL
        If MODALIDADEAPL <> Nothing Then
            With cmd
                .Parameters.Add("@MODALIDADE_APL", SqlDbType.VarChar)
                .Parameters("@MODALIDADE_APL").Value = MODALIDADEAPL.Trim()
            End With
        End If

        'No_TransacaoTEF
        If NoTransacaoTEF <> Nothing Then
            ' NoTransacaoTEF and CdResgateFidelidadeAdministradora are added whenever they are
            ' nonzero.
            With cmd
                .Parameters.Add("@No_TransacaoTEF", SqlDbType.Int)
                .Parameters("@No_TransacaoTEF").Value = NoTransacaoTEF
            End With
        End If

        'Cd_ResgateFidelidadeAdministradora
        If CdResgateFidelidadeAdministradora <> Nothing Then
            With cmd
                .Parameters.Add("@Cd_ResgateFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@Cd_ResgateFidelidadeAdministradora").Value = CdResgateFidelidadeAdministradora
            End With
        End If

        Try
            ' The row count is discarded; server errors are wrapped below.
            cmd.ExecuteNonQuery() ' Executa o comando
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates a POS transaction row with the same binding rules as incluirTransacaoPosSitef: zero
    ''' and empty arguments add no parameter, and text values other than NmTipoRecebimento are
    ''' trimmed.
    ''' </summary>
    Private Sub ILogSitefPosDAL__updateTransacaoPosSitef(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DsIdentificacao As String, NoAndamento As Integer, Optional CdAbastecimento As Integer = 0, Optional CdCaixa As Integer = 0, Optional CdFuncionario As Integer = 0, Optional CdTipoRecebimento As Integer = 0, Optional NmTipoRecebimento As String = "", Optional TERMINAL As String = "", Optional NUMEROSERIE As String = "", Optional VERSAOAPL As String = "", Optional MODALIDADEAPL As String = "", Optional NoTransacaoTEF As Integer = 0, Optional CdResgateFidelidadeAdministradora As Integer = 0) Implements ILogSitefPosDAL._updateTransacaoPosSitef
        ' Unlike the insert, the builder receives all fourteen values, including NoTransacaoTEF
        ' and CdResgateFidelidadeAdministradora, so its text and the parameters added below follow
        ' the same zero checks.
        Dim SQLString As String = LogSitefPosDALSQL._consultarTransacaoPosSitefSqlUpDate(CdPessoaUsuaria, DsIdentificacao, NoAndamento, CdAbastecimento, CdCaixa, CdFuncionario, CdTipoRecebimento, NmTipoRecebimento, TERMINAL, NUMEROSERIE, VERSAOAPL, MODALIDADEAPL, NoTransacaoTEF, CdResgateFidelidadeAdministradora)

        Dim cmd As New SqlCommand(SQLString, DirectCast(BDados.Conexao, SqlConnection))

        'Cd_PessoaUsuaria
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'Ds_Identificacao
        If DsIdentificacao <> Nothing Then
            With cmd
                .Parameters.Add("@Ds_Identificacao", SqlDbType.VarChar)
                .Parameters("@Ds_Identificacao").Value = DsIdentificacao.Trim()
            End With
        End If

        'No_Andamento
        If NoAndamento <> Nothing Then
            ' NoAndamento = 0 adds no @No_Andamento, so an update cannot write a zero step through
            ' this parameter.
            With cmd
                .Parameters.Add("@No_Andamento", SqlDbType.Int)
                .Parameters("@No_Andamento").Value = NoAndamento
            End With
        End If

        'Cd_Abastecimento
        If CdAbastecimento <> Nothing Then
            With cmd
                .Parameters.Add("@Cd_Abastecimento", SqlDbType.Int)
                .Parameters("@Cd_Abastecimento").Value = CdAbastecimento
            End With
        End If

        'Cd_Caixa
        If CdCaixa <> Nothing Then
            With cmd
                .Parameters.Add("@Cd_Caixa", SqlDbType.Int)
                .Parameters("@Cd_Caixa").Value = CdCaixa
            End With
        End If

        'Cd_Funcionario
        If CdFuncionario <> Nothing Then
            With cmd
                .Parameters.Add("@Cd_Funcionario", SqlDbType.Int)
                .Parameters("@Cd_Funcionario").Value = CdFuncionario
            End With
        End If

        'Cd_TipoRecebimento
        If CdTipoRecebimento <> Nothing Then
            With cmd
                .Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int)
                .Parameters("@Cd_TipoRecebimento").Value = CdTipoRecebimento
            End With
        End If

        'Nm_TipoRecebimento
        If NmTipoRecebimento <> Nothing Then
            With cmd
                .Parameters.Add("@Nm_TipoRecebimento", SqlDbType.VarChar)
                .Parameters("@Nm_TipoRecebimento").Value = NmTipoRecebimento
            End With
        End If

        'TERMINAL
        If TERMINAL <> Nothing Then
            ' As in the insert, a TERMINAL made only of spaces passes the check and is sent as an
            ' empty string.
            With cmd
                .Parameters.Add("@TERMINAL", SqlDbType.VarChar)
                .Parameters("@TERMINAL").Value = TERMINAL.Trim()
            End With
        End If

        'NUMEROSERIE
        If NUMEROSERIE <> Nothing Then
            With cmd
                .Parameters.Add("@NUMERO_SERIE", SqlDbType.VarChar)
                .Parameters("@NUMERO_SERIE").Value = NUMEROSERIE.Trim()
            End With
        End If

        'VERSAOAPL
        If VERSAOAPL <> Nothing Then
            With cmd
                .Parameters.Add("@VERSAO_APL", SqlDbType.VarChar)
                .Parameters("@VERSAO_APL").Value = VERSAOAPL.Trim()
            End With
        End If

        'MODALIDADEAPL
        If MODALIDADEAPL <> Nothing Then
            With cmd
                .Parameters.Add("@MODALIDADE_APL", SqlDbType.VarChar)
                .Parameters("@MODALIDADE_APL").Value = MODALIDADEAPL.Trim()
            End With
        End If

        'No_TransacaoTEF
        If NoTransacaoTEF <> Nothing Then
            With cmd
                .Parameters.Add("@No_TransacaoTEF", SqlDbType.Int)
                .Parameters("@No_TransacaoTEF").Value = NoTransacaoTEF
            End With
        End If

        'Cd_ResgateFidelidadeAdministradora
        If CdResgateFidelidadeAdministradora <> Nothing Then
            With cmd
                .Parameters.Add("@Cd_ResgateFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@Cd_ResgateFidelidadeAdministradora").Value = CdResgateFidelidadeAdministradora
            End With
        End If

        Try
            ' Rows affected are ignored, so an update that matches no row is silent.
            cmd.ExecuteNonQuery() ' Executa o comando
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the POS transaction rows that the builder's text selects by user and identification.
    ''' Unlike the other members, this method is Public, so it can also be called directly on the
    ''' class.
    ''' </summary>
    Public Sub _excluirTransacaoPosSitef(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DsIdentificacao As String) Implements ILogSitefPosDAL._excluirTransacaoPosSitef
        ' The builder receives the untrimmed identification; the parameter below is trimmed.
        Dim SQLString As String = LogSitefPosDALSQL._excluirTransacaoPosSitefSQL(CdPessoaUsuaria, DsIdentificacao)

        ' Cria o comando
        Dim cmd As New SqlCommand(SQLString, DirectCast(BDados.Conexao, SqlConnection))

        'CdPessoaUsuaria
        If CdPessoaUsuaria <> 0 Then
            ' Names here carry no underscore (@CdPessoaUsuaria, @DsIdentificacao), matching
            ' existeTransacaoPosSitef rather than the insert and update.
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'DsIdentificacao
        If DsIdentificacao <> Nothing Then
            ' Nothing or "" adds no parameter; otherwise the trimmed value is sent, so "  X9 "
            ' matches stored "X9".
            With cmd
                .Parameters.Add("@DsIdentificacao", SqlDbType.VarChar)
                .Parameters("@DsIdentificacao").Value = DsIdentificacao.Trim()
            End With
        End If

        Try
            ' The affected-row count is not checked, so nothing signals when no row was deleted.
            cmd.ExecuteNonQuery() ' Executa o comando
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds the insert command with its parameters declared but no values, for incluir to fill.
    ''' Every parameter declared here receives a value there, so the two lists must change together.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim SQLString As String = LogSitefPosDALSQL._consultarSQLInsert()

        Dim cmd As New SqlCommand(SQLString, DirectCast(conexao, SqlConnection))

        ' A VarChar Size caps what SqlParameter sends, and longer values are cut without error.
        ' For example, a 10-character TERMINAL keeps only its first 8. BANDEIRA and REDE_AUT hold
        ' the brand and network names the web app writes (up to 29 and 18 characters).
        cmd.Parameters.Add("@BANDEIRA", SqlDbType.VarChar, 30, "BANDEIRA")
        ' For Int and Bit parameters the Size argument has no effect, since those types have a
        ' fixed length. The last argument only names a source column, which matters when the
        ' command is used by a DataAdapter.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@COD_AUTORIZACAO", SqlDbType.VarChar, 15, "COD_AUTORIZACAO")
        cmd.Parameters.Add("@COD_CLIENTE", SqlDbType.VarChar, 20, "COD_CLIENTE")
        cmd.Parameters.Add("@CODRESP", SqlDbType.VarChar, 2, "CODRESP")
        cmd.Parameters.Add("@CODTRANS", SqlDbType.VarChar, 2, "CODTRANS")
        cmd.Parameters.Add("@COMP_CUPOM_FISCAL", SqlDbType.VarChar, 20, "COMP_CUPOM_FISCAL")
        cmd.Parameters.Add("@COMP_DATA_FISCAL", SqlDbType.VarChar, 8, "COMP_DATA_FISCAL")
        cmd.Parameters.Add("@COMP_HORA_FISCAL", SqlDbType.VarChar, 6, "COMP_HORA_FISCAL")
        cmd.Parameters.Add("@DATAHORA_SITEF", SqlDbType.VarChar, 14, "DATAHORA_SITEF")
        cmd.Parameters.Add("@EMPRESA", SqlDbType.VarChar, 8, "EMPRESA")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@MOD_TRN", SqlDbType.Int, 10, "MOD_TRN")
        cmd.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
        cmd.Parameters.Add("@No_LogSitefPos", SqlDbType.Int, 10, "No_LogSitefPos")
        cmd.Parameters.Add("@No_TransacaoTEF", SqlDbType.Int, 10, "No_TransacaoTEF")
        cmd.Parameters.Add("@NOME_PORTADOR", SqlDbType.VarChar, 60, "NOME_PORTADOR")
        cmd.Parameters.Add("@NSU_HOST", SqlDbType.VarChar, 15, "NSU_HOST")
        cmd.Parameters.Add("@NSU_HOST_DIGITADO", SqlDbType.VarChar, 15, "NSU_HOST_DIGITADO")
        cmd.Parameters.Add("@NSU_HOST_RECARGA", SqlDbType.VarChar, 15, "NSU_HOST_RECARGA")
        cmd.Parameters.Add("@NSU_SITEF", SqlDbType.VarChar, 6, "NSU_SITEF")
        cmd.Parameters.Add("@NSU_SITEF_RECARGA", SqlDbType.VarChar, 6, "NSU_SITEF_RECARGA")
        cmd.Parameters.Add("@NUM_PARC", SqlDbType.Int, 10, "NUM_PARC")
        cmd.Parameters.Add("@PAN_CARTAO_MASCARADO", SqlDbType.VarChar, 25, "PAN_CARTAO_MASCARADO")
        cmd.Parameters.Add("@REDE_AUT", SqlDbType.VarChar, 20, "REDE_AUT")
        cmd.Parameters.Add("@REENVIO", SqlDbType.Int, 10, "REENVIO")
        cmd.Parameters.Add("@SUB_NOME_FANTASIA", SqlDbType.VarChar, 22, "SUB_NOME_FANTASIA")
        cmd.Parameters.Add("@TERMINAL", SqlDbType.VarChar, 8, "TERMINAL")
        cmd.Parameters.Add("@TIPO_PARC", SqlDbType.VarChar, 2, "TIPO_PARC")
        cmd.Parameters.Add("@TIPO_TRN", SqlDbType.Int, 10, "TIPO_TRN")
        ' No precision or scale is set on the Decimal parameters VALOR and VLTROCO, so SqlClient
        ' takes them from each value sent.
        cmd.Parameters.Add("@VALOR", SqlDbType.Decimal, 15, "VALOR")
        cmd.Parameters.Add("@VENCIMENTO_CARTAO", SqlDbType.VarChar, 4, "VENCIMENTO_CARTAO")
        cmd.Parameters.Add("@VLTROCO", SqlDbType.Decimal, 15, "VLTROCO")

        Return cmd

    End Function
    ''' <summary>
    ''' Builds the update command with the same parameter names, types and sizes as the insert.
    ''' alterar assigns every one of them, so a parameter missing here would make that assignment
    ''' throw.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim SQLString As String = LogSitefPosDALSQL._consultarSQLUpdate()

        Dim cmd As New SqlCommand(SQLString, DirectCast(conexao, SqlConnection))

        ' The VarChar sizes match the insert factory, so a value cut there is cut the same way
        ' here.
        cmd.Parameters.Add("@BANDEIRA", SqlDbType.VarChar, 30, "BANDEIRA")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@COD_AUTORIZACAO", SqlDbType.VarChar, 15, "COD_AUTORIZACAO")
        cmd.Parameters.Add("@COD_CLIENTE", SqlDbType.VarChar, 20, "COD_CLIENTE")
        cmd.Parameters.Add("@CODRESP", SqlDbType.VarChar, 2, "CODRESP")
        cmd.Parameters.Add("@CODTRANS", SqlDbType.VarChar, 2, "CODTRANS")
        cmd.Parameters.Add("@COMP_CUPOM_FISCAL", SqlDbType.VarChar, 20, "COMP_CUPOM_FISCAL")
        cmd.Parameters.Add("@COMP_DATA_FISCAL", SqlDbType.VarChar, 8, "COMP_DATA_FISCAL")
        cmd.Parameters.Add("@COMP_HORA_FISCAL", SqlDbType.VarChar, 6, "COMP_HORA_FISCAL")
        cmd.Parameters.Add("@DATAHORA_SITEF", SqlDbType.VarChar, 14, "DATAHORA_SITEF")
        cmd.Parameters.Add("@EMPRESA", SqlDbType.VarChar, 8, "EMPRESA")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@MOD_TRN", SqlDbType.Int, 10, "MOD_TRN")
        cmd.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
        cmd.Parameters.Add("@No_LogSitefPos", SqlDbType.Int, 10, "No_LogSitefPos")
        cmd.Parameters.Add("@No_TransacaoTEF", SqlDbType.Int, 10, "No_TransacaoTEF")
        cmd.Parameters.Add("@NOME_PORTADOR", SqlDbType.VarChar, 60, "NOME_PORTADOR")
        cmd.Parameters.Add("@NSU_HOST", SqlDbType.VarChar, 15, "NSU_HOST")
        cmd.Parameters.Add("@NSU_HOST_DIGITADO", SqlDbType.VarChar, 15, "NSU_HOST_DIGITADO")
        cmd.Parameters.Add("@NSU_HOST_RECARGA", SqlDbType.VarChar, 15, "NSU_HOST_RECARGA")
        cmd.Parameters.Add("@NSU_SITEF", SqlDbType.VarChar, 6, "NSU_SITEF")
        cmd.Parameters.Add("@NSU_SITEF_RECARGA", SqlDbType.VarChar, 6, "NSU_SITEF_RECARGA")
        cmd.Parameters.Add("@NUM_PARC", SqlDbType.Int, 10, "NUM_PARC")
        cmd.Parameters.Add("@PAN_CARTAO_MASCARADO", SqlDbType.VarChar, 25, "PAN_CARTAO_MASCARADO")
        cmd.Parameters.Add("@REDE_AUT", SqlDbType.VarChar, 20, "REDE_AUT")
        cmd.Parameters.Add("@REENVIO", SqlDbType.Int, 10, "REENVIO")
        cmd.Parameters.Add("@SUB_NOME_FANTASIA", SqlDbType.VarChar, 22, "SUB_NOME_FANTASIA")
        cmd.Parameters.Add("@TERMINAL", SqlDbType.VarChar, 8, "TERMINAL")
        cmd.Parameters.Add("@TIPO_PARC", SqlDbType.VarChar, 2, "TIPO_PARC")
        cmd.Parameters.Add("@TIPO_TRN", SqlDbType.Int, 10, "TIPO_TRN")
        cmd.Parameters.Add("@VALOR", SqlDbType.Decimal, 15, "VALOR")
        cmd.Parameters.Add("@VENCIMENTO_CARTAO", SqlDbType.VarChar, 4, "VENCIMENTO_CARTAO")
        cmd.Parameters.Add("@VLTROCO", SqlDbType.Decimal, 15, "VLTROCO")

        Return cmd

    End Function
    ''' <summary>
    ''' Builds the delete command with the two key parameters declared but no values. excluir
    ''' assigns both values before executing.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoLogSitefPos As Integer) As DbCommand
        Dim SQLString As String = LogSitefPosDALSQL._consultarSQLDelete()

        Dim cmd As New SqlCommand(SQLString, DirectCast(conexao, SqlConnection))

        ' Primary Keys
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@No_LogSitefPos", SqlDbType.Int, 10, "No_LogSitefPos")

        Return cmd

    End Function

    ''' <summary>
    ''' Builds a delete command for POS transaction rows, with the user and identification
    ''' parameters declared but no values. The caller must set both before executing.
    ''' </summary>
    Private Function _consultarComandoExcluirTransacaoPosSitef(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef DsIdentificacao As Integer) As DbCommand
        Dim SQLString As String = LogSitefPosDALSQL._consultarSQLDeleteTransacaoPosSitef()

        Dim cmd As New SqlCommand(SQLString, DirectCast(conexao, SqlConnection))

        ' Primary Keys
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' Ds_Identificacao is capped at 20 characters, so a longer identification is cut before it
        ' reaches the server.
        cmd.Parameters.Add("@Ds_Identificacao", SqlDbType.VarChar, 20, "Ds_Identificacao")

        Return cmd
    End Function

End Class
