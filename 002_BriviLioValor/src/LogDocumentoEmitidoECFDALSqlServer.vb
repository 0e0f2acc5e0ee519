' Carries out the ILogDocumentoEmitidoECFDAL contract against SQL Server. Each method builds a
' command on the connection held by a BancoDeDados, with SQL text taken from
' LogDocumentoEmitidoECFDALSQL. Rows are keyed by four values, CdPessoaUsuaria, DtEmissao, NoCOO
' and NoImpressora, which the lookup, existence, delete and checksum methods take. Insert, update,
' delete and the checksum updates get a command from the factories in the Comandos region, with
' its parameters already declared, and only fill in values. The query methods build their command
' inline and add a parameter only for filters that are set. SQL Server errors raised while a
' command runs come out as ExecuteSqlException, with the SqlException kept inside.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Every member that does database work is Private and bound with Implements, so callers reach it
''' only through an ILogDocumentoEmitidoECFDAL reference.
''' </summary>
Public Class LogDocumentoEmitidoECFDALSqlServer
    Implements ILogDocumentoEmitidoECFDAL

#Region " ILogDocumentoEmitidoECFDAL "

#Region " Consulta "

    ''' <summary>
    ''' Returns an open reader over the rows matching whichever filters are set. The same four
    ''' values go to _consultarSQLSelect, and a parameter is bound here only for a value that
    ''' differs from its type's default.
    ''' </summary>
    Private Function ConsultarDataReader(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = 0, Optional DtEmissao As Date = Nothing, Optional NoCOO As Integer = 0, Optional NoImpressora As Byte = 0) As DbDataReader Implements ILogDocumentoEmitidoECFDAL._consultar
        Dim SQL As String = LogDocumentoEmitidoECFDALSQL._consultarSQLSelect(CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        ' On an Integer or Byte, "<> Nothing" means nonzero, and on a Date it means not
        ' Date.MinValue, so a genuine filter of 0 (say NoCOO = 0) is never bound. These names have
        ' no underscore (@CdPessoaUsuaria), unlike the insert and update commands
        ' (@Cd_PessoaUsuaria). They must match the placeholders in the generated SELECT text, or
        ' SQL Server reports an undeclared variable.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria
            End With
        End If
        If DtEmissao <> Nothing Then
            With Comando
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime).Value = DtEmissao
            End With
        End If
        If NoCOO <> Nothing Then
            With Comando
                .Parameters.Add("@NoCOO", SqlDbType.Int).Value = NoCOO
            End With
        End If
        If NoImpressora <> Nothing Then
            With Comando
                ' NoImpressora is a Byte but is sent as SqlDbType.Int, so any value from 1 to 255
                ' passes through unchanged.
                .Parameters.Add("@NoImpressora", SqlDbType.Int).Value = NoImpressora
            End With
        End If
        ' Only SqlException is wrapped, with the command and the original error handed to
        ' ParaString.MergeSqlEParametro for the message. Any other exception, for example
        ' InvalidOperationException from a closed connection, goes to the second branch.
        Try
            ' Without a CommandBehavior, the connection stays open after the reader closes. The
            ' caller owns the reader and must close it before running another command on this
            ' connection, unless multiple active result sets are enabled.
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Follows the same binding rule as ConsultarDataReader, but with the _obterSQLSelect text. The
    ''' four key values are required by the signature, yet a zero or Date.MinValue still leaves the
    ''' matching parameter out, exactly as in the query above.
    ''' </summary>
    Private Function ConsultarDataReaderObter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCOO As Integer, ByRef NoImpressora As Byte) As DbDataReader Implements ILogDocumentoEmitidoECFDAL._obter
        Dim SQL As String = LogDocumentoEmitidoECFDALSQL._obterSQLSelect(CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria
            End With
        End If
        If DtEmissao <> Nothing Then
            With Comando
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime).Value = DtEmissao
            End With
        End If
        If NoCOO <> Nothing Then
            With Comando
                .Parameters.Add("@NoCOO", SqlDbType.Int).Value = NoCOO
            End With
        End If
        If NoImpressora <> Nothing Then
            With Comando
                .Parameters.Add("@NoImpressora", SqlDbType.Int).Value = NoImpressora
            End With
        End If
        Try
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region " Incluir "

    ''' <summary>
    ''' Fills the fifteen parameters that _consultarComandoIncluir declared, from the business
    ''' object, and runs the INSERT. Key and text fields that hold their default (0, Date.MinValue
    ''' or Nothing) are written as NULL; for example, a BO with NoCOO = 0 stores NULL in No_COO, not
    ''' 0.
    ''' </summary>
    Private Sub Incluir(ByRef BDados As BancoDeDados, ByRef LogDocumentoEmitidoECFBO As LogDocumentoEmitidoECFBO) Implements ILogDocumentoEmitidoECFDAL._incluir
        Dim Comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With LogDocumentoEmitidoECFBO
            If .CdPessoaUsuaria <> Nothing Then Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            ' Ds_TipoDocumento was declared with size 3, so a longer string is cut to its first
            ' three characters when sent.
            If .DsTipoDocumento IsNot Nothing Then Comando.Parameters("@Ds_TipoDocumento").Value = .DsTipoDocumento Else Comando.Parameters("@Ds_TipoDocumento").Value = Convert.DBNull
            If .DtEmissao <> Nothing Then Comando.Parameters("@Dt_Emissao").Value = .DtEmissao Else Comando.Parameters("@Dt_Emissao").Value = Convert.DBNull
            If .DtFim <> Nothing Then Comando.Parameters("@Dt_Fim").Value = .DtFim Else Comando.Parameters("@Dt_Fim").Value = Convert.DBNull
            If .DtInicio <> Nothing Then Comando.Parameters("@Dt_Inicio").Value = .DtInicio Else Comando.Parameters("@Dt_Inicio").Value = Convert.DBNull
            ' The flag, counter, checksum and value fields are tested with IsDBNull rather than
            ' against their default. False or 0 is therefore written as that value, and only a
            ' DBNull held in the property becomes NULL.
            If Not IsDBNull(.IcSangria) Then Comando.Parameters("@Ic_Sangria").Value = .IcSangria Else Comando.Parameters("@Ic_Sangria").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If Not IsDBNull(.IcSuprimento) Then Comando.Parameters("@Ic_Suprimento").Value = .IcSuprimento Else Comando.Parameters("@Ic_Suprimento").Value = Convert.DBNull
            If Not IsDBNull(.NoChecksumPAF) Then Comando.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF Else Comando.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
            If Not IsDBNull(.NoContadorCDC) Then Comando.Parameters("@No_ContadorCDC").Value = .NoContadorCDC Else Comando.Parameters("@No_ContadorCDC").Value = Convert.DBNull
            If Not IsDBNull(.NoContadorGNF) Then Comando.Parameters("@No_ContadorGNF").Value = .NoContadorGNF Else Comando.Parameters("@No_ContadorGNF").Value = Convert.DBNull
            If Not IsDBNull(.NoContadorGRG) Then Comando.Parameters("@No_ContadorGRG").Value = .NoContadorGRG Else Comando.Parameters("@No_ContadorGRG").Value = Convert.DBNull
            If .NoCOO <> Nothing Then Comando.Parameters("@No_COO").Value = .NoCOO Else Comando.Parameters("@No_COO").Value = Convert.DBNull
            If .NoImpressora <> Nothing Then Comando.Parameters("@No_Impressora").Value = .NoImpressora Else Comando.Parameters("@No_Impressora").Value = Convert.DBNull
            If Not IsDBNull(.VlDocumento) Then Comando.Parameters("@Vl_Documento").Value = .VlDocumento Else Comando.Parameters("@Vl_Documento").Value = Convert.DBNull
        End With
        Try
            ' The affected-row count is discarded, so success means only that SQL Server raised no
            ' error.
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region " Alterar "

    ''' <summary>
    ''' Mirrors Incluir with the UPDATE text from _consultarComandoAtualizar. The same fifteen
    ''' parameters and the same default-to-NULL rules apply, so which row changes depends on how
    ''' that text uses the key parameters. A change to the field mapping in one of these two methods
    ''' normally has to be made in the other as well.
    ''' </summary>
    Private Sub Alterar(ByRef BDados As BancoDeDados, ByRef LogDocumentoEmitidoECFBO As LogDocumentoEmitidoECFBO) Implements ILogDocumentoEmitidoECFDAL._alterar
        Dim Comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With LogDocumentoEmitidoECFBO
            If .CdPessoaUsuaria <> Nothing Then Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .DsTipoDocumento IsNot Nothing Then Comando.Parameters("@Ds_TipoDocumento").Value = .DsTipoDocumento Else Comando.Parameters("@Ds_TipoDocumento").Value = Convert.DBNull
            If .DtEmissao <> Nothing Then Comando.Parameters("@Dt_Emissao").Value = .DtEmissao Else Comando.Parameters("@Dt_Emissao").Value = Convert.DBNull
            If .DtFim <> Nothing Then Comando.Parameters("@Dt_Fim").Value = .DtFim Else Comando.Parameters("@Dt_Fim").Value = Convert.DBNull
            If .DtInicio <> Nothing Then Comando.Parameters("@Dt_Inicio").Value = .DtInicio Else Comando.Parameters("@Dt_Inicio").Value = Convert.DBNull
            If Not IsDBNull(.IcSangria) Then Comando.Parameters("@Ic_Sangria").Value = .IcSangria Else Comando.Parameters("@Ic_Sangria").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If Not IsDBNull(.IcSuprimento) Then Comando.Parameters("@Ic_Suprimento").Value = .IcSuprimento Else Comando.Parameters("@Ic_Suprimento").Value = Convert.DBNull
            If Not IsDBNull(.NoChecksumPAF) Then Comando.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF Else Comando.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
            If Not IsDBNull(.NoContadorCDC) Then Comando.Parameters("@No_ContadorCDC").Value = .NoContadorCDC Else Comando.Parameters("@No_ContadorCDC").Value = Convert.DBNull
            If Not IsDBNull(.NoContadorGNF) Then Comando.Parameters("@No_ContadorGNF").Value = .NoContadorGNF Else Comando.Parameters("@No_ContadorGNF").Value = Convert.DBNull
            If Not IsDBNull(.NoContadorGRG) Then Comando.Parameters("@No_ContadorGRG").Value = .NoContadorGRG Else Comando.Parameters("@No_ContadorGRG").Value = Convert.DBNull
            If .NoCOO <> Nothing Then Comando.Parameters("@No_COO").Value = .NoCOO Else Comando.Parameters("@No_COO").Value = Convert.DBNull
            If .NoImpressora <> Nothing Then Comando.Parameters("@No_Impressora").Value = .NoImpressora Else Comando.Parameters("@No_Impressora").Value = Convert.DBNull
            If Not IsDBNull(.VlDocumento) Then Comando.Parameters("@Vl_Documento").Value = .VlDocumento Else Comando.Parameters("@Vl_Documento").Value = Convert.DBNull
        End With
        Try
            ' If no row matches, nothing is raised, because the row count is ignored.
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region " Excluir "

    ''' <summary>
    ''' Deletes by the four key values, which are set here with no default-to-NULL mapping, so 0 is
    ''' sent as 0. A DtEmissao left at Date.MinValue lies below the SQL DateTime range. The call
    ''' then fails while the parameter is converted, before SQL Server sees it, and that failure
    ''' comes through the non-SqlException branch.
    ''' </summary>
    Private Sub Excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCOO As Integer, ByRef NoImpressora As Byte) Implements ILogDocumentoEmitidoECFDAL._excluir
        Dim Comando As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora)
        With Comando
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Dt_Emissao").Value = DtEmissao
            .Parameters("@No_COO").Value = NoCOO
            .Parameters("@No_Impressora").Value = NoImpressora
        End With
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region " Existe "

    ''' <summary>
    ''' Builds the same conditional filter as the query methods and reads the first column of the
    ''' first row as a String.
    ''' </summary>
    Private Function Existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCOO As Integer, ByRef NoImpressora As Byte) As Boolean Implements ILogDocumentoEmitidoECFDAL._existe
        Dim SQL As String = LogDocumentoEmitidoECFDALSQL._existeSQLSelect(CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria
            End With
        End If
        If DtEmissao <> Nothing Then
            With Comando
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime).Value = DtEmissao
            End With
        End If
        If NoCOO <> Nothing Then
            With Comando
                .Parameters.Add("@NoCOO", SqlDbType.Int).Value = NoCOO
            End With
        End If
        If NoImpressora <> Nothing Then
            With Comando
                .Parameters.Add("@NoImpressora", SqlDbType.Int).Value = NoImpressora
            End With
        End If
        Try
            Dim Achou As String = Comando.ExecuteScalar
            ' With no row, ExecuteScalar returns Nothing, and VB compares a Nothing String as
            ' equal to String.Empty, so the result is False. Any non-empty value gives True, and a
            ' first column that is itself an empty string also gives False.
            If Achou <> String.Empty Then Return True Else Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region " Outros Métodos "

    ''' <summary>
    ''' Runs the parameterless identifier query and converts its scalar to Integer. If no row comes
    ''' back, Nothing converts to 0, while a DBNull result fails the cast.
    ''' </summary>
    Private Function ConsultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILogDocumentoEmitidoECFDAL._consultarIdentificador
        Dim SQL As String = LogDocumentoEmitidoECFDALSQL._consultarSQLSelectIdentificador
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Return CType(Comando.ExecuteScalar, Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the checksum stored for the row matched by the filters that are set, with the same
    ''' conditional binding as the query methods.
    ''' </summary>
    Private Function ObterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCOO As Integer, ByRef NoImpressora As Byte) As Integer Implements ILogDocumentoEmitidoECFDAL._obterNoCheckSum
        Dim SQL As String = LogDocumentoEmitidoECFDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria
            End With
        End If
        If DtEmissao <> Nothing Then
            With Comando
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime).Value = DtEmissao
            End With
        End If
        If NoCOO <> Nothing Then
            With Comando
                .Parameters.Add("@NoCOO", SqlDbType.Int).Value = NoCOO
            End With
        End If
        If NoImpressora <> Nothing Then
            With Comando
                .Parameters.Add("@NoImpressora", SqlDbType.Int).Value = NoImpressora
            End With
        End If


        Try
            ' Runs the scalar query twice: once for the DBNull test and once for the value. A NULL
            ' column gives 0, and no matching row gives Nothing, which CType also turns into 0. A
            ' result of 0 therefore cannot tell a missing row from a stored zero.
            If IsDBNull(Comando.ExecuteScalar) = True Then Return 0 Else Return CType(Comando.ExecuteScalar, Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub AtualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LogDocumentoEmitidoECFBO As LogDocumentoEmitidoECFBO) Implements ILogDocumentoEmitidoECFDAL._atualizarCheckSumDeRegistroPAF
        Dim Comando As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With LogDocumentoEmitidoECFBO
            If .CdPessoaUsuaria <> Nothing Then Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .DtEmissao <> Nothing Then Comando.Parameters("@Dt_Emissao").Value = .DtEmissao Else Comando.Parameters("@Dt_Emissao").Value = Convert.DBNull
            If .NoCOO <> Nothing Then Comando.Parameters("@No_COO").Value = .NoCOO Else Comando.Parameters("@No_COO").Value = Convert.DBNull
            If .NoImpressora <> Nothing Then Comando.Parameters("@No_Impressora").Value = .NoImpressora Else Comando.Parameters("@No_Impressora").Value = Convert.DBNull
        End With
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update, whose command takes no parameters.
    ''' </summary>
    Private Sub AtualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ILogDocumentoEmitidoECFDAL._atualizarCheckSumDeTabelaPAF
        Dim Comando As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Function ValidarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ILogDocumentoEmitidoECFDAL._validarCheckSumDeTabelaPAF
        Dim SQL As String = LogDocumentoEmitidoECFDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Dim Ret As Boolean = True
        Try
            Return Ret
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function ValidarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LogDocumentoEmitidoECFBO As LogDocumentoEmitidoECFBO) As Boolean Implements ILogDocumentoEmitidoECFDAL._validarCheckSumDeRegistroPAF
        Dim SQL As String = LogDocumentoEmitidoECFDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Dim Ret As Boolean = True
        Try
            Return Ret
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#End Region

#Region " Comandos "

    ''' <summary>
    ''' Declares the fifteen insert parameters with their SQL types and leaves the values unset
    ''' until Incluir fills them. Every name here must match a lookup in Incluir, because
    ''' Parameters(name) throws for a name that was never added. A new command is built on each
    ''' call, so nothing carries over between inserts. The fourth argument is a source column name,
    ''' which is used only when a command runs through a data adapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = LogDocumentoEmitidoECFDALSQL._consultarSQLInsert()
        Dim Comando As New SqlCommand(SQL, conexao)
        With Comando
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_TipoDocumento", SqlDbType.VarChar, 3, "Ds_TipoDocumento")
            .Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
            .Parameters.Add("@Dt_Fim", SqlDbType.DateTime, 10, "Dt_Fim")
            .Parameters.Add("@Dt_Inicio", SqlDbType.DateTime, 10, "Dt_Inicio")
            .Parameters.Add("@Ic_Sangria", SqlDbType.Bit, 6, "Ic_Sangria")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Ic_Suprimento", SqlDbType.Bit, 6, "Ic_Suprimento")
            .Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
            .Parameters.Add("@No_ContadorCDC", SqlDbType.Int, 10, "No_ContadorCDC")
            .Parameters.Add("@No_ContadorGNF", SqlDbType.Int, 10, "No_ContadorGNF")
            .Parameters.Add("@No_ContadorGRG", SqlDbType.Int, 10, "No_ContadorGRG")
            .Parameters.Add("@No_COO", SqlDbType.Int, 10, "No_COO")
            .Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
            ' No precision or scale is set for @Vl_Documento, so SqlClient derives them from each
            ' decimal it sends.
            .Parameters.Add("@Vl_Documento", SqlDbType.Decimal, 15, "Vl_Documento")
        End With
        Return Comando
    End Function

    ''' <summary>
    ''' Uses the same fifteen declarations as _consultarComandoIncluir, against the UPDATE text.
    ''' Alterar depends on these names matching its lookups one for one.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = LogDocumentoEmitidoECFDALSQL._consultarSQLUpdate()
        Dim Comando As New SqlCommand(SQL, conexao)
        With Comando
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_TipoDocumento", SqlDbType.VarChar, 3, "Ds_TipoDocumento")
            .Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
            .Parameters.Add("@Dt_Fim", SqlDbType.DateTime, 10, "Dt_Fim")
            .Parameters.Add("@Dt_Inicio", SqlDbType.DateTime, 10, "Dt_Inicio")
            .Parameters.Add("@Ic_Sangria", SqlDbType.Bit, 6, "Ic_Sangria")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Ic_Suprimento", SqlDbType.Bit, 6, "Ic_Suprimento")
            .Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
            .Parameters.Add("@No_ContadorCDC", SqlDbType.Int, 10, "No_ContadorCDC")
            .Parameters.Add("@No_ContadorGNF", SqlDbType.Int, 10, "No_ContadorGNF")
            .Parameters.Add("@No_ContadorGRG", SqlDbType.Int, 10, "No_ContadorGRG")
            .Parameters.Add("@No_COO", SqlDbType.Int, 10, "No_COO")
            .Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
            .Parameters.Add("@Vl_Documento", SqlDbType.Decimal, 15, "Vl_Documento")
        End With
        Return Comando
    End Function

    ''' <summary>
    ''' Declares only the four key parameters for the DELETE and leaves their values for Excluir to
    ''' assign.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCOO As Integer, ByRef NoImpressora As Byte) As DbCommand
        Dim SQL As String = LogDocumentoEmitidoECFDALSQL._consultarSQLDelete()
        Dim Comando As New SqlCommand(SQL, conexao)
        With Comando
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
            .Parameters.Add("@No_COO", SqlDbType.Int, 10, "No_COO")
            .Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        End With
        Return Comando
    End Function

    ''' <summary>
    ''' Declares the key-only parameters for the per-row checksum UPDATE, which
    ''' AtualizarCheckSumDeRegistroPAF then fills from the business object.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = LogDocumentoEmitidoECFDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim Comando As New SqlCommand(SQL, conexao)
        With Comando
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
            .Parameters.Add("@No_COO", SqlDbType.Int, 10, "No_COO")
            .Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        End With
        Return Comando
    End Function

    ''' <summary>
    ''' Returns a fresh command over the table-wide checksum text with no parameters, so that text
    ''' must not reference any placeholder.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = LogDocumentoEmitidoECFDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim Comando As New SqlCommand(SQL, conexao)
        Return Comando
    End Function

#End Region

End Class
