' Maps the loyalty-programme parameter rows of each user person to SQL Server commands: reads
' return an open reader or a scalar, and writes bind a business object's fields to parameters
' before running the statement. Every method takes its SQL text from
' ParametroProgramaFidelidadeDALSQL and runs it on BDados.Conexao, so that connection must already
' be open and the caller owns transaction and connection lifetime. Insert, update and delete get
' their parameter collections from the private builders at the end, and the callers fill in the
' values. Each SqlException is wrapped in ExecuteSqlException with a message built from the
' failing command, keeping the original as inner exception.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Descritor
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient

''' <summary>Classe de acesso a dados (DAL) com as sequências de comandos SQL que serão executados no Banco de Dados SQL Server. Entidade ParametroProgramaFidelidade.</summary>
Public Class ParametroProgramaFidelidadeDALSqlServer
    Implements IParametroProgramaFidelidadeDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0) As Data.Common.DbDataReader Implements IParametroProgramaFidelidadeDAL._consultar
        Dim strSQL As String
        Dim comm As SqlCommand
        Dim readerDados As SqlDataReader

        ' The same code goes to the SQL builder and to the binding below, so the built text must
        ' name @CdPessoaUsuaria only when the code is nonzero; otherwise SQL Server rejects the
        ' undeclared variable.
        strSQL = ParametroProgramaFidelidadeDALSQL._consultarSQLSelect(CdPessoaUsuaria)

        comm = New SqlCommand(strSQL, BDados.Conexao)
        ' Zero means no user filter: no parameter is bound, and the builder decides what the
        ' unfiltered query returns.
        If CdPessoaUsuaria <> 0 Then
            With comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The reader stays open on the shared connection, so the caller must close it before
            ' running other commands there, unless that connection allows multiple active result
            ' sets.
            readerDados = comm.ExecuteReader
        Catch exSQL As SqlException
            ' The wrapper keeps the SqlException as inner exception, so error numbers stay
            ' reachable for callers that inspect it.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comm, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try

        Return readerDados
    End Function

    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Data.Common.DbDataReader Implements IParametroProgramaFidelidadeDAL._obter
        Dim strSQL As String
        Dim comm As SqlCommand
        Dim readerDados As SqlDataReader

        strSQL = ParametroProgramaFidelidadeDALSQL._obterSQLSelect(CdPessoaUsuaria)

        comm = New SqlCommand(strSQL, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            readerDados = comm.ExecuteReader
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comm, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try

        Return readerDados
    End Function

    ''' <summary>
    ''' Inserts one row from the business object. Every column is bound under the names declared in
    ''' _consultarComandoIncluir, so a rename there must be repeated here and in the SQL text.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroProgramaFidelidadeBO As ParametroProgramaFidelidadeBO) Implements IParametroProgramaFidelidadeDAL._incluir
        Dim cmmAux As Data.Common.DbCommand

        cmmAux = _consultarComandoIncluir(BDados.Conexao)

        With ParametroProgramaFidelidadeBO
            ' A user code of 0 is stored as NULL rather than 0.
            If .CdPessoaUsuaria <> 0 Then
                cmmAux.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmmAux.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            ' Only Nothing becomes NULL. An empty string is sent as an empty value.
            If Not .DsEmailContatoSite Is Nothing Then
                cmmAux.Parameters("@Ds_EmailContatoSite").Value = .DsEmailContatoSite
            Else
                cmmAux.Parameters("@Ds_EmailContatoSite").Value = DBNull.Value
            End If
            If Not .DsTextoSobreDoSite Is Nothing Then
                cmmAux.Parameters("@Ds_TextoSobreDoSite").Value = .DsTextoSobreDoSite
            Else
                cmmAux.Parameters("@Ds_TextoSobreDoSite").Value = DBNull.Value
            End If
            ' IsDBNull is True only when the property holds DBNull.Value, so flag and type fields
            ' set to DBNull reach the database as NULL and any other value is sent as it stands.
            If Not IsDBNull(.IcIdentificarClienteBiometriaDigital) Then
                cmmAux.Parameters("@Ic_IdentificarClienteBiometriaDigital").Value = .IcIdentificarClienteBiometriaDigital
            Else
                cmmAux.Parameters("@Ic_IdentificarClienteBiometriaDigital").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcIdentificarClientePorCartaoCodBarras) Then
                cmmAux.Parameters("@Ic_IdentificarClientePorCartaoCodBarras").Value = .IcIdentificarClientePorCartaoCodBarras
            Else
                cmmAux.Parameters("@Ic_IdentificarClientePorCartaoCodBarras").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcIdentificarClientePorCartaoTarjaMagnetica) Then
                cmmAux.Parameters("@Ic_IdentificarClientePorCartaoTarjaMagnetica").Value = .IcIdentificarClientePorCartaoTarjaMagnetica
            Else
                cmmAux.Parameters("@Ic_IdentificarClientePorCartaoTarjaMagnetica").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcIdentificarClientePorCpfESenha) Then
                cmmAux.Parameters("@Ic_IdentificarClientePorCpfESenha").Value = .IcIdentificarClientePorCpfESenha
            Else
                cmmAux.Parameters("@Ic_IdentificarClientePorCpfESenha").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcIdentificarClientePorEtiquetaRFID) Then
                cmmAux.Parameters("@Ic_IdentificarClientePorEtiquetaRFID").Value = .IcIdentificarClientePorEtiquetaRFID
            Else
                cmmAux.Parameters("@Ic_IdentificarClientePorEtiquetaRFID").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoTipoContaFidelidade) Then
                cmmAux.Parameters("@No_TipoContaFidelidade").Value = .NoTipoContaFidelidade
            Else
                cmmAux.Parameters("@No_TipoContaFidelidade").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmmAux.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmmAux.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If
        End With

        Try
            ' The affected row count is discarded, so a statement that inserts nothing does not
            ' raise an error here.
            cmmAux.ExecuteNonQuery()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmmAux, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroProgramaFidelidadeBO As ParametroProgramaFidelidadeBO) Implements IParametroProgramaFidelidadeDAL._alterar
        Dim cmmAux As Data.Common.DbCommand

        cmmAux = _consultarComandoAtualizar(BDados.Conexao)

        With ParametroProgramaFidelidadeBO
            If .CdPessoaUsuaria <> 0 Then
                cmmAux.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmmAux.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            If Not .DsEmailContatoSite Is Nothing Then
                cmmAux.Parameters("@Ds_EmailContatoSite").Value = .DsEmailContatoSite
            Else
                cmmAux.Parameters("@Ds_EmailContatoSite").Value = DBNull.Value
            End If
            If Not .DsTextoSobreDoSite Is Nothing Then
                cmmAux.Parameters("@Ds_TextoSobreDoSite").Value = .DsTextoSobreDoSite
            Else
                cmmAux.Parameters("@Ds_TextoSobreDoSite").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcIdentificarClienteBiometriaDigital) Then
                cmmAux.Parameters("@Ic_IdentificarClienteBiometriaDigital").Value = .IcIdentificarClienteBiometriaDigital
            Else
                cmmAux.Parameters("@Ic_IdentificarClienteBiometriaDigital").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcIdentificarClientePorCartaoCodBarras) Then
                cmmAux.Parameters("@Ic_IdentificarClientePorCartaoCodBarras").Value = .IcIdentificarClientePorCartaoCodBarras
            Else
                cmmAux.Parameters("@Ic_IdentificarClientePorCartaoCodBarras").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcIdentificarClientePorCartaoTarjaMagnetica) Then
                cmmAux.Parameters("@Ic_IdentificarClientePorCartaoTarjaMagnetica").Value = .IcIdentificarClientePorCartaoTarjaMagnetica
            Else
                cmmAux.Parameters("@Ic_IdentificarClientePorCartaoTarjaMagnetica").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcIdentificarClientePorCpfESenha) Then
                cmmAux.Parameters("@Ic_IdentificarClientePorCpfESenha").Value = .IcIdentificarClientePorCpfESenha
            Else
                cmmAux.Parameters("@Ic_IdentificarClientePorCpfESenha").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcIdentificarClientePorEtiquetaRFID) Then
                cmmAux.Parameters("@Ic_IdentificarClientePorEtiquetaRFID").Value = .IcIdentificarClientePorEtiquetaRFID
            Else
                cmmAux.Parameters("@Ic_IdentificarClientePorEtiquetaRFID").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoTipoContaFidelidade) Then
                cmmAux.Parameters("@No_TipoContaFidelidade").Value = .NoTipoContaFidelidade
            Else
                cmmAux.Parameters("@No_TipoContaFidelidade").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmmAux.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmmAux.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If
        End With

        Try
            ' ExecuteNonQuery's count is ignored, so an update that matches no row ends silently.
            cmmAux.ExecuteNonQuery()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmmAux, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes by user code. Unlike insert and update, a zero code is sent as 0, not NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) Implements IParametroProgramaFidelidadeDAL._excluir
        Dim cmmAux As Data.Common.DbCommand

        ' The code passed here is not used by the builder, which only declares @Cd_PessoaUsuaria;
        ' the value is set on the next line.
        cmmAux = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria)

        cmmAux.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            cmmAux.ExecuteNonQuery()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmmAux, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether a row exists by reading the first column of the first result row as text.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IParametroProgramaFidelidadeDAL._existe
        Dim strSQL As String
        Dim comm As SqlCommand
        Dim strExiste As String

        strSQL = ParametroProgramaFidelidadeDALSQL._existeSQLSelect(CdPessoaUsuaria)

        comm = New SqlCommand(strSQL, BDados.Conexao)

        ' Binding follows the same nonzero rule as _consultar, so the existence SQL must agree
        ' with it.
        If CdPessoaUsuaria <> 0 Then
            With comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' With Option Strict off, the scalar is converted to String implicitly. When no row
            ' comes back, ExecuteScalar yields Nothing, which VB compares equal to String.Empty,
            ' so the method returns False.
            strExiste = comm.ExecuteScalar
            If strExiste <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comm, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the integer that _consultarSQLSelectIdentificador selects, with no parameters.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IParametroProgramaFidelidadeDAL._consultarIdentificador
        Dim strSQL As String
        Dim comm As SqlCommand

        strSQL = ParametroProgramaFidelidadeDALSQL._consultarSQLSelectIdentificador()

        comm = New SqlCommand(strSQL, BDados.Conexao)
        Try
            ' CType turns a missing row (Nothing) into 0, while a NULL result raises
            ' InvalidCastException, which the general catch rethrows.
            Return CType(comm.ExecuteScalar(), Integer)
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comm, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the scalar from the checksum query for a user code, or 0 when the query yields NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Integer Implements IParametroProgramaFidelidadeDAL._obterNoCheckSum
        Dim strSQL As String
        Dim comm As SqlCommand

        strSQL = ParametroProgramaFidelidadeDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria)

        comm = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The command runs once for this test and again on the return line, so the value
            ' returned comes from the second execution. When no row comes back, Nothing is not
            ' DBNull, and the implicit conversion on return turns it into 0.
            If IsDBNull(comm.ExecuteScalar) Then
                Return 0
            Else
                Return comm.ExecuteScalar
            End If
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comm, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Builds the insert command with one typed parameter per column, values unset. _incluir fills
    ''' them by name, so the names here, in _incluir and in the insert SQL must match exactly.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim strSQL As String
        Dim comm As SqlCommand

        strSQL = ParametroProgramaFidelidadeDALSQL._consultarSQLInsert()

        comm = New SqlCommand(strSQL, conexao)

        With comm.Parameters
            ' The fourth argument is the source column name, which matters only if the command is
            ' used by a data adapter. The direct Value assignments in _incluir do not rely on it.
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            ' Unlike the fixed-size Int and Bit types, these VarChar sizes (200 and 8000) bound
            ' the text sent for e-mail and site description.
            .Add("@Ds_EmailContatoSite", SqlDbType.VarChar, 200, "Ds_EmailContatoSite")
            .Add("@Ds_TextoSobreDoSite", SqlDbType.VarChar, 8000, "Ds_TextoSobreDoSite")
            .Add("@Ic_IdentificarClienteBiometriaDigital", SqlDbType.Bit, 6, "Ic_IdentificarClienteBiometriaDigital")
            .Add("@Ic_IdentificarClientePorCartaoCodBarras", SqlDbType.Bit, 6, "Ic_IdentificarClientePorCartaoCodBarras")
            .Add("@Ic_IdentificarClientePorCartaoTarjaMagnetica", SqlDbType.Bit, 6, "Ic_IdentificarClientePorCartaoTarjaMagnetica")
            .Add("@Ic_IdentificarClientePorCpfESenha", SqlDbType.Bit, 6, "Ic_IdentificarClientePorCpfESenha")
            .Add("@Ic_IdentificarClientePorEtiquetaRFID", SqlDbType.Bit, 6, "Ic_IdentificarClientePorEtiquetaRFID")
            .Add("@No_TipoContaFidelidade", SqlDbType.Int, 10, "No_TipoContaFidelidade")
            .Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With

        Return comm
    End Function

    ''' <summary>
    ''' Declares the same ten parameters as the insert builder, so _alterar can bind both commands
    ''' in the same way. A column added to one must be added to the other and to both SQL texts.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim strSQL As String
        Dim comm As SqlCommand

        strSQL = ParametroProgramaFidelidadeDALSQL._consultarSQLUpdate()

        comm = New SqlCommand(strSQL, conexao)

        With comm.Parameters
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Add("@Ds_EmailContatoSite", SqlDbType.VarChar, 200, "Ds_EmailContatoSite")
            .Add("@Ds_TextoSobreDoSite", SqlDbType.VarChar, 8000, "Ds_TextoSobreDoSite")
            .Add("@Ic_IdentificarClienteBiometriaDigital", SqlDbType.Bit, 6, "Ic_IdentificarClienteBiometriaDigital")
            .Add("@Ic_IdentificarClientePorCartaoCodBarras", SqlDbType.Bit, 6, "Ic_IdentificarClientePorCartaoCodBarras")
            .Add("@Ic_IdentificarClientePorCartaoTarjaMagnetica", SqlDbType.Bit, 6, "Ic_IdentificarClientePorCartaoTarjaMagnetica")
            .Add("@Ic_IdentificarClientePorCpfESenha", SqlDbType.Bit, 6, "Ic_IdentificarClientePorCpfESenha")
            .Add("@Ic_IdentificarClientePorEtiquetaRFID", SqlDbType.Bit, 6, "Ic_IdentificarClientePorEtiquetaRFID")
            .Add("@No_TipoContaFidelidade", SqlDbType.Int, 10, "No_TipoContaFidelidade")
            .Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With

        Return comm
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer) As Data.Common.DbCommand
        Dim strSQL As String
        Dim comm As SqlCommand

        strSQL = ParametroProgramaFidelidadeDALSQL._consultarSQLDelete()

        comm = New SqlCommand(strSQL, conexao)

        With comm.Parameters
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With

        Return comm
    End Function

End Class
