' Stores backup log records in SQL Server and keeps a file queue for records that could not be
' inserted. Each database method builds a SqlCommand on the caller's connection from SQL text
' supplied by LogBackupDALSQL or LogErrosDALSQL, binds named parameters and runs it. SQL errors
' are rethrown as ExecuteSqlException. When inserting a single record fails, the record is
' appended as one comma-separated key=value line to LogBackup.Config in the common files folder.
' The next single insert first reads that file, resends the entries dated today, and then deletes
' the file or rewrites it with the entries still pending.
Imports System.Text
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Comum.Util

''' <summary>
''' The class holds no fields; every method works through the BancoDeDados passed in. Its Conexao is
''' cast with DirectCast to SqlConnection, so a connection from any other provider fails with an
''' InvalidCastException.
''' </summary>
Public Class LogBackupDALSqlServer
    Implements ILogBackupDAL

#Region "Métodos específicos do sgbd"

    ''' <summary>
    ''' Appends one record line to the queue file. For example, IdBackup 7, sequence 3, no cloud
    ''' time and a checked flag produce
    ''' "IdLogBackup=0,IdBackup=7,NoSequenciaBackup=3,HrBackupCliente=&lt;date
    ''' text&gt;,HrBackupNuvem=,DsHashMD5=&lt;hash&gt;,IcFoiConferidoBackupNuvem=True".
    ''' </summary>
    Private Sub _gerarArquivoDeLogBackup(IdLogBackup As Integer, IdBackup As Integer, NoSequenciaBackup As Integer, HrBackupNuvem As Date, HrBackupCliente As Date, DsHashMD5 As String, IcFoiConferidoBackupNuvem As Boolean)
        Dim ArquivoLogBackup As New StringBuilder
        Dim pArquivo As String = Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\LogBackup.Config"

        ' If the folder is missing, the method only shows a message box and writes nothing, so the
        ' record is lost. The file itself is created by the writer on first use.
        If (Not My.Computer.FileSystem.DirectoryExists(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS)) Then
            MsgBox("Antes de executar crie o diretorio '" & Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS, MsgBoxStyle.Exclamation, "Aviso")
        Else
            'monta o arquivo de backup
            ArquivoLogBackup.Append("IdLogBackup=").Append(IdLogBackup)
            ArquivoLogBackup.Append(",IdBackup=").Append(IdBackup)
            ArquivoLogBackup.Append(",NoSequenciaBackup=").Append(NoSequenciaBackup)

            ' A Date equal to Nothing is the type's minimum value. It is written as an empty
            ' value, so the reader skips it and leaves the property unset.
            If HrBackupCliente = Nothing Then
                ArquivoLogBackup.Append(",HrBackupCliente=")
            Else
                ' Appending a Date writes its text in the current culture. CDate on the reading
                ' side must therefore run under the same culture to parse it back.
                ArquivoLogBackup.Append(",HrBackupCliente=").Append(HrBackupCliente)
            End If

            If HrBackupNuvem = Nothing Then
                ArquivoLogBackup.Append(",HrBackupNuvem=")
            Else
                ArquivoLogBackup.Append(",HrBackupNuvem=").Append(HrBackupNuvem)
            End If

            ' Fields are separated by commas, so no value may contain a comma or the reader will
            ' cut it into separate fields.
            ArquivoLogBackup.Append(",DsHashMD5=").Append(DsHashMD5)
            ArquivoLogBackup.Append(",IcFoiConferidoBackupNuvem=").Append(IcFoiConferidoBackupNuvem)

            ' The Trim that follows removes this line break again. The writer adds exactly one
            ' line break per record with WriteLine.
            ArquivoLogBackup.AppendLine()
            _gravaLinhaArquivoTexto(pArquivo, ArquivoLogBackup.ToString.Trim)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the queued records from the file and passes the ones dated today to the list
    ''' insert. That insert then deletes or rewrites the file. If the file does not exist, nothing
    ''' happens.
    ''' </summary>
    Private Sub _obterListaFazerLogBackup(ByRef BDados As Comum.BancoDeDados)
        Dim pListLogBackup As New List(Of LogBackupBO)
        Dim Caminho As String = Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS
        Dim Arquivo As String = "LogBackup.Config"

        If System.IO.File.Exists(Caminho & "\" & Arquivo) Then
            Dim LinhasDoArquivo As String
            Dim Linhas As String()

            LinhasDoArquivo = _lerLinhaArquivoTexto(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\LogBackup.Config")
            ' Each nonblank line of the file is one record, as written by
            ' _gerarArquivoDeLogBackup.
            Linhas = LinhasDoArquivo.Split(ControlChars.CrLf)

            For ContLinha As Integer = 0 To Linhas.Length - 1
                Dim pLogBackupBO As New LogBackupBO(BDados)
                Dim LinhaLogBackup As String = Linhas(ContLinha)
                ' Each field is matched by its name anywhere in the text, so field order in the
                ' line does not matter. The value is everything after the first "=".
                Dim ColunasLogBackup As String() = LinhaLogBackup.Split(",")

                For ContColuna As Integer = 0 To ColunasLogBackup.Length - 1
                    Dim DadosColunaLogBackup As String = ColunasLogBackup(ContColuna)

                    With pLogBackupBO
                        ' "IdLogBackup" does not contain the text "IdBackup", so each of the two
                        ' ID fields sets only its own property.
                        If DadosColunaLogBackup.IndexOf("IdLogBackup") <> -1 Then .IdLogBackup = DadosColunaLogBackup.Substring(DadosColunaLogBackup.IndexOf("=") + 1)
                        If DadosColunaLogBackup.IndexOf("IdBackup") <> -1 Then .IdBackup = DadosColunaLogBackup.Substring(DadosColunaLogBackup.IndexOf("=") + 1)
                        If DadosColunaLogBackup.IndexOf("NoSequenciaBackup") <> -1 Then .NoSequenciaBackup = DadosColunaLogBackup.Substring(DadosColunaLogBackup.IndexOf("=") + 1)

                        If DadosColunaLogBackup.IndexOf("HrBackupCliente") <> -1 Then
                            ' An empty value is skipped, so a time written as empty stays unset on
                            ' the object instead of failing in CDate.
                            If DadosColunaLogBackup.Substring(DadosColunaLogBackup.IndexOf("=") + 1) <> String.Empty Then _
                            .HrBackupCliente = CDate(DadosColunaLogBackup.Substring(DadosColunaLogBackup.IndexOf("=") + 1))
                        End If

                        If DadosColunaLogBackup.IndexOf("HrBackupNuvem") <> -1 Then
                            If DadosColunaLogBackup.Substring(DadosColunaLogBackup.IndexOf("=") + 1) <> String.Empty Then _
                            .HrBackupNuvem = CDate(DadosColunaLogBackup.Substring(DadosColunaLogBackup.IndexOf("=") + 1))
                        End If

                        If DadosColunaLogBackup.IndexOf("DsHashMD5") <> -1 Then .DsHashMD5 = DadosColunaLogBackup.Substring(DadosColunaLogBackup.IndexOf("=") + 1)
                        If DadosColunaLogBackup.IndexOf("IcFoiConferidoBackupNuvem") <> -1 Then .IcFoiConferidoBackupNuvem = DadosColunaLogBackup.Substring(DadosColunaLogBackup.IndexOf("=") + 1)
                    End With
                Next

                'só adiciona no objeto de envio p/ servidor no dia q foi feito o backup
                If pLogBackupBO.IdBackup <> 0 Then
                    ' Only records whose client backup date is today are resent. If none qualify,
                    ' the list is empty and the list insert simply deletes the file, discarding
                    ' the older records.
                    If pLogBackupBO.HrBackupCliente.Date = Now.Date Then
                        pListLogBackup.Add(pLogBackupBO)
                    End If
                End If
            Next

            ' Runs inside the single-record insert, before that insert's own row, so queued
            ' records reach the database first.
            _atualizarLogBackupNoBancoBrivilio(BDados, pListLogBackup)
        End If
    End Sub

    ''' <summary>
    ''' Append mode creates the file when it is missing. Each call adds one line at the end.
    ''' </summary>
    Private Sub _gravaLinhaArquivoTexto(ByVal DsCaminhoArquivo As String, ByVal ArquivoTXT As String)
        Dim ArquivoGravacao As IO.StreamWriter

        'verifica se existe o arquivo, se não cria um novo
        ArquivoGravacao = New IO.StreamWriter(DsCaminhoArquivo, True) 'True para append dos dados no fim do arquivo

        'escreve as linhas do arquivo texto
        ArquivoGravacao.WriteLine(ArquivoTXT)

        'libera a memória 
        ArquivoGravacao.Flush()
        ArquivoGravacao.Dispose()
    End Sub

    ''' <summary>
    ''' Returns the file's nonblank lines, each followed by CrLf. For example, lines "a", "" and "b"
    ''' give "a" CrLf "b" CrLf. A missing file gives an empty string.
    ''' </summary>
    Private Shared Function _lerLinhaArquivoTexto(arquivo As String) As String
        Dim LeitorDoArquivo As IO.StreamReader
        Dim ConteudoDoArquivo As String = String.Empty
        Dim LinhaLida As String = String.Empty

        If IO.File.Exists(arquivo) Then
            LeitorDoArquivo = New IO.StreamReader(arquivo)

            Do
                LinhaLida = LeitorDoArquivo.ReadLine
                ' ReadLine returns Nothing at end of file. That is the only exit from the loop,
                ' and the reader is disposed there.
                If LinhaLida Is Nothing Then
                    LeitorDoArquivo.Dispose()
                    Exit Do
                Else
                    If LinhaLida <> String.Empty Then
                        ConteudoDoArquivo += LinhaLida & ControlChars.CrLf
                    End If
                End If
            Loop
        End If

        Return ConteudoDoArquivo
    End Function

    Private Sub _apagaArquivoLogBackup()
        Dim CaminimhoCompletoDoArquivoDeLogBackup As String
        ' The same file the other methods write, LogBackup.Config.
        CaminimhoCompletoDoArquivoDeLogBackup = Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\LogBackup.Config"

        ' Deleting only an existing file makes repeated calls harmless once the file is gone.
        If My.Computer.FileSystem.FileExists(CaminimhoCompletoDoArquivoDeLogBackup) Then
            My.Computer.FileSystem.DeleteFile(CaminimhoCompletoDoArquivoDeLogBackup)
        End If
    End Sub

    ''' <summary>
    ''' Builds the insert command with named parameters and their source column names. _incluir
    ''' fills the values. With SqlClient, parameters bind by name, so the order they are added in
    ''' does not have to follow the SQL text.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQL As String = LogBackupDALSQL._consultarSQLInsert
        Dim cmd As New SqlClient.SqlCommand(SQL, DirectCast(conexao, SqlClient.SqlConnection))

        ' The size 32 sets the length of the VarChar hash parameter.
        cmd.Parameters.Add("@DsHashMD5", SqlDbType.VarChar, 32, "DsHashMD5")
        cmd.Parameters.Add("@HrBackupCliente", SqlDbType.DateTime, 10, "HrBackupCliente")
        cmd.Parameters.Add("@HrBackupNuvem", SqlDbType.DateTime, 10, "HrBackupNuvem")
        cmd.Parameters.Add("@IcFoiConferidoBackupNuvem", SqlDbType.Bit, 6, "IcFoiConferidoBackupNuvem")
        cmd.Parameters.Add("@IdBackup", SqlDbType.Int, 10, "IdBackup")
        cmd.Parameters.Add("@IdLogBackup", SqlDbType.Int, 10, "IdLogBackup")
        cmd.Parameters.Add("@NoSequenciaBackup", SqlDbType.Int, 10, "NoSequenciaBackup")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same seven parameters as the insert command. _alterar fills them the same way
    ''' _incluir does.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQL As String = LogBackupDALSQL._consultarSQLUpdate
        Dim cmd As New SqlClient.SqlCommand(SQL, DirectCast(conexao, SqlClient.SqlConnection))

        cmd.Parameters.Add("@DsHashMD5", SqlDbType.VarChar, 32, "DsHashMD5")
        cmd.Parameters.Add("@HrBackupCliente", SqlDbType.DateTime, 10, "HrBackupCliente")
        cmd.Parameters.Add("@HrBackupNuvem", SqlDbType.DateTime, 10, "HrBackupNuvem")
        cmd.Parameters.Add("@IcFoiConferidoBackupNuvem", SqlDbType.Bit, 6, "IcFoiConferidoBackupNuvem")
        cmd.Parameters.Add("@IdBackup", SqlDbType.Int, 10, "IdBackup")
        cmd.Parameters.Add("@IdLogBackup", SqlDbType.Int, 10, "IdLogBackup")
        cmd.Parameters.Add("@NoSequenciaBackup", SqlDbType.Int, 10, "NoSequenciaBackup")

        Return cmd
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef IdLogBackup As Integer) As Common.DbCommand
        Dim SQL As String = LogBackupDALSQL._consultarSQLDelete
        Dim cmd As New SqlClient.SqlCommand(SQL, DirectCast(conexao, SqlClient.SqlConnection))

        cmd.Parameters.Add("@IdLogBackup", SqlDbType.Int, 10, "IdLogBackup")

        Return cmd
    End Function

#End Region

#Region "ILogBackupDAL"

    ''' <summary>
    ''' Filter arguments left at their defaults (0, empty, or -1 for the flag) add no parameter. The
    ''' command therefore carries only the parameters for the filters actually given. The same
    ''' arguments are passed to the SQL builder.
    ''' </summary>
    Function _consultar(ByRef BDados As Comum.BancoDeDados, Optional IdLogBackup As Integer = 0, Optional DsHashMD5 As String = "", Optional IcFoiConferidoBackupNuvem As Integer = -1, Optional IdBackup As Integer = 0, Optional NmApelido As String = "", Optional IdCliente As Integer = 0) As Common.DbDataReader Implements ILogBackupDAL._consultar
        Dim SQL As String = LogBackupDALSQL._consultarSQLSelect(IdLogBackup, DsHashMD5, IcFoiConferidoBackupNuvem, IdBackup, NmApelido, IdCliente)
        Dim cmd As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        ' An Integer compared with Nothing is compared with 0, so an ID of 0 means no filter.
        If IdLogBackup <> Nothing Then
            With cmd
                .Parameters.Add("@IdLogBackup", SqlDbType.Int)
                .Parameters("@IdLogBackup").Value = IdLogBackup
            End With
        End If

        ' A hash made only of spaces counts as no filter. The NmApelido check below does not trim,
        ' so spaces there do count as a filter.
        If DsHashMD5.Trim <> "" Then
            With cmd
                .Parameters.Add("@DsHashMD5", SqlDbType.VarChar)
                .Parameters("@DsHashMD5").Value = DsHashMD5
            End With
        End If

        ' -1 means no filter. Any other value is bound as the Bit parameter.
        If IcFoiConferidoBackupNuvem <> -1 Then
            With cmd
                .Parameters.Add("@IcFoiConferidoBackupNuvem", SqlDbType.Bit)
                .Parameters("@IcFoiConferidoBackupNuvem").Value = IcFoiConferidoBackupNuvem
            End With
        End If

        If IdBackup <> Nothing Then
            With cmd
                .Parameters.Add("@IdBackup", SqlDbType.Int)
                .Parameters("@IdBackup").Value = IdBackup
            End With
        End If

        If IdCliente <> Nothing Then
            With cmd
                .Parameters.Add("@IdCliente", SqlDbType.Int)
                .Parameters("@IdCliente").Value = IdCliente
            End With
        End If

        If NmApelido <> String.Empty Then
            With cmd
                .Parameters.Add("@NmApelido", SqlDbType.VarChar)
                .Parameters("@NmApelido").Value = NmApelido
            End With
        End If

        ' Returns an open reader on the shared connection. The caller must close it before running
        ' another command on that connection, unless the connection allows multiple active result
        ' sets. A SqlException is wrapped with text built from the command and the error, and the
        ' original is kept as the inner exception.
        Try : Return cmd.ExecuteReader
        Catch ex As SqlClient.SqlException : Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception : Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads one record by identifier. An identifier of 0 adds no parameter, exactly as in
    ''' _consultar.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef IdLogBackup As Integer) As Common.DbDataReader Implements ILogBackupDAL._obter
        Dim SQL As String = LogBackupDALSQL._obterSQLSelect(IdLogBackup)
        Dim cmd As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If IdLogBackup <> Nothing Then
            With cmd
                .Parameters.Add("@IdLogBackup", SqlDbType.Int)
                .Parameters("@IdLogBackup").Value = IdLogBackup
            End With
        End If

        Try : Return cmd.ExecuteReader
        Catch ex As SqlClient.SqlException : Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception : Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Converts empty values before inserting. A Nothing hash becomes an empty string, a date equal
    ''' to Nothing becomes NULL, and an ID of 0 becomes NULL. For example, IdBackup 0 is stored as
    ''' NULL rather than 0.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef LogBackupBO As LogBackupBO) Implements ILogBackupDAL._incluir
        Dim cmd As Common.DbCommand
        cmd = _consultarComandoIncluir(BDados.Conexao)

        With LogBackupBO
            If .DsHashMD5 IsNot Nothing Then
                cmd.Parameters("@DsHashMD5").Value = .DsHashMD5
            Else
                cmd.Parameters("@DsHashMD5").Value = String.Empty
            End If

            If .HrBackupCliente <> Nothing Then
                cmd.Parameters("@HrBackupCliente").Value = .HrBackupCliente
            Else
                cmd.Parameters("@HrBackupCliente").Value = Convert.DBNull
            End If

            If .HrBackupNuvem <> Nothing Then
                cmd.Parameters("@HrBackupNuvem").Value = .HrBackupNuvem
            Else
                cmd.Parameters("@HrBackupNuvem").Value = Convert.DBNull
            End If

            ' Only a DBNull value is sent as NULL here. Any other value, including False or 0, is
            ' passed through unchanged.
            If Not IsDBNull(.IcFoiConferidoBackupNuvem) Then
                cmd.Parameters("@IcFoiConferidoBackupNuvem").Value = .IcFoiConferidoBackupNuvem
            Else
                cmd.Parameters("@IcFoiConferidoBackupNuvem").Value = Convert.DBNull
            End If

            If .IdBackup <> Nothing Then
                cmd.Parameters("@IdBackup").Value = .IdBackup
            Else
                cmd.Parameters("@IdBackup").Value = Convert.DBNull
            End If

            If .IdLogBackup <> Nothing Then
                cmd.Parameters("@IdLogBackup").Value = .IdLogBackup
            Else
                cmd.Parameters("@IdLogBackup").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoSequenciaBackup) Then
                cmd.Parameters("@NoSequenciaBackup").Value = .NoSequenciaBackup
            Else
                cmd.Parameters("@NoSequenciaBackup").Value = Convert.DBNull
            End If

        End With

        ' The command runs on BDados.Conexao, so any transaction or open state belongs to the
        ' caller.
        Try : cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException : Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception : Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same empty-value mapping as _incluir, so a field that is empty on the object is
    ''' written as NULL or an empty hash.
    ''' </summary>
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef LogBackupBO As LogBackupBO) Implements ILogBackupDAL._alterar
        Dim cmd As Common.DbCommand
        cmd = _consultarComandoAtualizar(BDados.Conexao)

        With LogBackupBO
            If .DsHashMD5 IsNot Nothing Then
                cmd.Parameters("@DsHashMD5").Value = .DsHashMD5
            Else
                cmd.Parameters("@DsHashMD5").Value = String.Empty
            End If

            If .HrBackupCliente <> Nothing Then
                cmd.Parameters("@HrBackupCliente").Value = .HrBackupCliente
            Else
                cmd.Parameters("@HrBackupCliente").Value = Convert.DBNull
            End If

            If .HrBackupNuvem <> Nothing Then
                cmd.Parameters("@HrBackupNuvem").Value = .HrBackupNuvem
            Else
                cmd.Parameters("@HrBackupNuvem").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcFoiConferidoBackupNuvem) Then
                cmd.Parameters("@IcFoiConferidoBackupNuvem").Value = .IcFoiConferidoBackupNuvem
            Else
                cmd.Parameters("@IcFoiConferidoBackupNuvem").Value = Convert.DBNull
            End If

            If .IdBackup <> Nothing Then
                cmd.Parameters("@IdBackup").Value = .IdBackup
            Else
                cmd.Parameters("@IdBackup").Value = Convert.DBNull
            End If

            If .IdLogBackup <> Nothing Then
                cmd.Parameters("@IdLogBackup").Value = .IdLogBackup
            Else
                cmd.Parameters("@IdLogBackup").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoSequenciaBackup) Then
                cmd.Parameters("@NoSequenciaBackup").Value = .NoSequenciaBackup
            Else
                cmd.Parameters("@NoSequenciaBackup").Value = Convert.DBNull
            End If

        End With

        Try : cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException : Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception : Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The identifier is bound as a parameter after the command is built, and the row matching it
    ''' is removed by the delete text.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdLogBackup As Integer) Implements ILogBackupDAL._excluir
        Dim cmd As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, IdLogBackup)

        cmd.Parameters("@IdLogBackup").Value = IdLogBackup

        Try : cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException : Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception : Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' IdLogBackup 0 adds no parameter, and the existence query text is still built from it.
    ''' </summary>
    Public Function _existe(ByRef BDados As BancoDeDados, ByRef IdLogBackup As Integer) As Boolean Implements ILogBackupDAL._existe
        Dim SQL As String = LogBackupDALSQL._existeSQLSelect(IdLogBackup)
        Dim cmd As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        Dim Resultado As String

        If IdLogBackup <> Nothing Then
            With cmd
                .Parameters.Add("@IdLogBackup", SqlDbType.Int)
                .Parameters("@IdLogBackup").Value = IdLogBackup
            End With
        End If

        Try
            'Retorna verdadeiro se existir, falso caso contrário.
            Resultado = CStr(cmd.ExecuteScalar)
            If Resultado <> String.Empty Then Return True
            Return False

        Catch ex As SqlClient.SqlException : Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception : Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The returned value is used as the IdLogBackup for new rows in both insert paths. CInt of
    ''' Nothing gives 0 when the query returns no row.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILogBackupDAL._consultarIdentificador
        Dim SQL As String = LogBackupDALSQL._consultarSQLSelectIdentificador
        Dim cmd As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        Try : Return CInt(cmd.ExecuteScalar)
        Catch ex As SqlClient.SqlException : Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception : Throw ex
        End Try
    End Function

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdLogBackup As Integer) As Integer Implements ILogBackupDAL._obterNoCheckSum
        Dim SQL As String = LogBackupDALSQL._obterNoCheckSumSQLSelect(IdLogBackup)
        Dim cmd As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If IdLogBackup <> Nothing Then
            With cmd
                .Parameters.Add("@IdLogBackup", SqlDbType.Int)
                .Parameters("@IdLogBackup").Value = IdLogBackup
            End With
        End If

        Try
            ' The query runs twice: once to test for DBNull, which returns 0, and once more to
            ' read the value.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return CInt(cmd.ExecuteScalar)
            End If

        Catch ex As SqlClient.SqlException : Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception : Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Like the other readers, the caller must close it before reusing the connection.
    ''' </summary>
    Function _consultarLogBackup(ByRef BDados As BancoDeDados) As Common.DbDataReader Implements ILogBackupDAL._consultarLogBackup
        Dim SQL As String = LogBackupDALSQL._consultarLogBackupSQLSelect
        Dim cmd As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        Try : Return cmd.ExecuteReader
        Catch ex As SqlClient.SqlException : Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception : Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Replays the file queue, gets a new identifier and inserts this record. On any exception, the
    ''' record is appended to the file for the next call to resend.
    ''' </summary>
    Sub _atualizarLogBackupNoBancoBrivilio(ByRef BDados As BancoDeDados, IdLogBackup As Integer, IdBackup As Integer, NoSequenciaBackup As Integer, HrBackupNuvem As Date, HrBackupCliente As Date, DsHashMD5 As String, IcFoiConferidoBackupNuvem As Boolean) Implements ILogBackupDAL._atualizarLogBackupNoBancoBrivilio
        Try
            ' The list insert catches its own errors, so a failed replay still lets this insert
            ' run. An unparsable date in the file, however, reaches the Catch below and queues
            ' this record instead.
            _obterListaFazerLogBackup(BDados)

            ' The identifier argument is replaced here. The caller's value is used only if this
            ' lookup fails and the Catch saves it.
            IdLogBackup = _consultarIdentificador(BDados)

            Dim SQL As String = LogBackupDALSQL._consultarSQLInsert
            Dim cmd As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

            With cmd
                .Parameters.Add("@IdLogBackup", SqlDbType.Int)
                .Parameters("@IdLogBackup").Value = IdLogBackup
            End With

            With cmd
                .Parameters.Add("@IdBackup", SqlDbType.Int)
                .Parameters("@IdBackup").Value = IdBackup
            End With

            With cmd
                .Parameters.Add("@NoSequenciaBackup", SqlDbType.Int)
                .Parameters("@NoSequenciaBackup").Value = NoSequenciaBackup
            End With

            With cmd
                .Parameters.Add("@HrBackupCliente", SqlDbType.DateTime)
                .Parameters("@HrBackupCliente").Value = HrBackupCliente
            End With

            With cmd
                .Parameters.Add("@HrBackupNuvem", SqlDbType.DateTime)
                ' An unset cloud time is sent as NULL. The client time has no such check and is
                ' sent as given.
                .Parameters("@HrBackupNuvem").Value = If(HrBackupNuvem = Nothing, Convert.DBNull, HrBackupNuvem)
            End With

            With cmd
                .Parameters.Add("@DsHashMD5", SqlDbType.VarChar)
                .Parameters("@DsHashMD5").Value = DsHashMD5
            End With

            With cmd
                .Parameters.Add("@IcFoiConferidoBackupNuvem", SqlDbType.Bit)
                .Parameters("@IcFoiConferidoBackupNuvem").Value = IcFoiConferidoBackupNuvem
            End With

            cmd.ExecuteNonQuery()
        Catch ex As Exception
            ' When the exception's Source hashes to this fixed value, the queued line gets
            ' IdLogBackup 0. The replay then requests a fresh identifier for it. Otherwise the
            ' identifier already held is saved with the record.
            If ex.Source.GetHashCode = 1938495861 Then
                _gerarArquivoDeLogBackup(0, IdBackup, NoSequenciaBackup, HrBackupNuvem, HrBackupCliente, DsHashMD5, IcFoiConferidoBackupNuvem)
            Else
                _gerarArquivoDeLogBackup(IdLogBackup, IdBackup, NoSequenciaBackup, HrBackupNuvem, HrBackupCliente, DsHashMD5, IcFoiConferidoBackupNuvem)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Inserts the queued records in list order on the shared connection and counts each success in
    ''' pInseridos. The count decides what the Catch rewrites.
    ''' </summary>
    Sub _atualizarLogBackupNoBancoBrivilio(ByRef BDados As BancoDeDados, ListLogBackupBO As List(Of LogBackupBO)) Implements ILogBackupDAL._atualizarLogBackupNoBancoBrivilio
        Dim pInseridos As Integer = 0
        Try
            For Each pLogBackupBO In ListLogBackupBO
                ' Pauses 300 ms before every insert, so five records take at least 1.5 seconds.
                Threading.Thread.Sleep(300)

                Dim SQL As String = LogBackupDALSQL._consultarSQLInsert
                Dim cmd As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

                With cmd
                    .Parameters.Add("@IdLogBackup", SqlDbType.Int)
                    ' A record saved with identifier 0 gets a new one at insert time. Any other
                    ' saved identifier is reused as is.
                    If pLogBackupBO.IdLogBackup = 0 Then
                        .Parameters("@IdLogBackup").Value = _consultarIdentificador(BDados)
                    Else
                        .Parameters("@IdLogBackup").Value = pLogBackupBO.IdLogBackup
                    End If
                End With

                With cmd
                    .Parameters.Add("@IdBackup", SqlDbType.Int)
                    .Parameters("@IdBackup").Value = pLogBackupBO.IdBackup
                End With

                With cmd
                    .Parameters.Add("@NoSequenciaBackup", SqlDbType.Int)
                    .Parameters("@NoSequenciaBackup").Value = pLogBackupBO.NoSequenciaBackup
                End With

                With cmd
                    .Parameters.Add("@HrBackupCliente", SqlDbType.DateTime)
                    .Parameters("@HrBackupCliente").Value = pLogBackupBO.HrBackupCliente
                End With

                With cmd
                    .Parameters.Add("@HrBackupNuvem", SqlDbType.DateTime)
                    ' Matches the single-record path: an unset cloud time is stored as NULL.
                    .Parameters("@HrBackupNuvem").Value = If(pLogBackupBO.HrBackupNuvem = Nothing, Convert.DBNull, pLogBackupBO.HrBackupNuvem)
                End With

                With cmd
                    .Parameters.Add("@DsHashMD5", SqlDbType.VarChar)
                    .Parameters("@DsHashMD5").Value = pLogBackupBO.DsHashMD5
                End With

                With cmd
                    .Parameters.Add("@IcFoiConferidoBackupNuvem", SqlDbType.Bit)
                    .Parameters("@IcFoiConferidoBackupNuvem").Value = pLogBackupBO.IcFoiConferidoBackupNuvem
                End With

                cmd.ExecuteNonQuery()
                pInseridos += 1
            Next
            ' The file is deleted only after every entry is inserted. If one insert fails the
            ' file is rewritten with only the entries not yet inserted in this pass.
            _apagaArquivoLogBackup()
        Catch ex As Exception
            ' When nothing was inserted, the file is left untouched, so every record in it,
            ' including the ones the date filter left out, stays queued. When some were inserted,
            ' the rewritten file holds only today's pending records. For example, with 4 records
            ' and a failure on the third, indices 2 and 3 are rewritten.
            If pInseridos > 0 Then
                _apagaArquivoLogBackup()
                For ContPendente As Integer = pInseridos To ListLogBackupBO.Count - 1
                    With ListLogBackupBO(ContPendente)
                        ' Rewritten records keep their stored identifier, so a 0 stays 0 and is
                        ' replaced on the next pass.
                        _gerarArquivoDeLogBackup(.IdLogBackup, .IdBackup, .NoSequenciaBackup, .HrBackupNuvem, .HrBackupCliente, .DsHashMD5, .IcFoiConferidoBackupNuvem)
                    End With
                Next
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs fixed SQL with no parameters and returns an open reader that the caller must close.
    ''' </summary>
    Function _consultarClienteLogBackup(ByRef BDados As BancoDeDados) As Common.DbDataReader Implements ILogBackupDAL._consultarClienteLogBackup
        Dim SQL As String = LogBackupDALSQL._consultarClienteLogBackupSQL
        Dim cmd As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        Try : Return cmd.ExecuteReader
        Catch ex As SqlClient.SqlException : Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception : Throw ex
        End Try
    End Function

    Sub _excluirLogBackupAntigos(ByRef BDados As BancoDeDados, IdBackup As Integer) Implements ILogBackupDAL._excluirLogBackupAntigos
        ' The delete text is built from IdBackup, and the same value is also bound as @IdBackup.
        Dim SQL As String = CStr(LogBackupDALSQL._excluirLogBackupAntigosSQL(IdBackup))
        Dim cmd As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        With cmd
            .Parameters.Add("@IdBackup", SqlDbType.Int)
            .Parameters("@IdBackup").Value = IdBackup
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Sub _excluirLogBackup(ByRef BDados As BancoDeDados, IdBackup As Integer) Implements ILogBackupDAL._excluirLogBackup
        ' Same pattern as _excluirLogBackupAntigos, with its own SQL text from LogBackupDALSQL.
        Dim SQL As String = CStr(LogBackupDALSQL._excluirLogBackupSQL(IdBackup))
        Dim cmd As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        With cmd
            .Parameters.Add("@IdBackup", SqlDbType.Int)
            .Parameters("@IdBackup").Value = IdBackup
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Writes a result record for the client. The error identifier, module and error text are
    ''' included only when DsErro is not empty. IcResultado and IdLogErros reach only the SQL
    ''' builder, not the parameters.
    ''' </summary>
    Sub _atualizarLogNoBancoBrivilio(ByRef BDados As BancoDeDados, IdCliente As Integer, IdModuloSistema As Integer, DsErro As String, IcResultado As Boolean) Implements ILogBackupDAL._atualizarLogNoBancoBrivilio
        Dim IdLogErros As Integer
        Dim pDsErro As String
        Dim SQL As String
        Dim cmd As SqlClient.SqlCommand

        pDsErro = DsErro

        '.::. Obter identificador do log de erros 
        If DsErro <> String.Empty Then IdLogErros = _obterIdLogErros(BDados)

        'a ordem dos parametros deve ser respeitada.
        SQL = LogErrosDALSQL._atualizarLogNoBancoBrivilioSQL(IdCliente, IdModuloSistema, IdLogErros, DsErro, IcResultado)
        ' When DsErro is empty, IdLogErros keeps its default of 0 when it is passed to the builder
        ' above.
        cmd = New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        With cmd
            .Parameters.Add("@IdCliente", SqlDbType.Int)
            .Parameters("@IdCliente").Value = IdCliente
        End With

        ' The module and error parameters are added only together with the error text, so the
        ' command for a run without an error carries @IdCliente alone.
        If pDsErro <> String.Empty Then
            With cmd
                .Parameters.Add("@IdModuloSistema", SqlDbType.Int)
                .Parameters("@IdModuloSistema").Value = IdModuloSistema
            End With

            With cmd
                .Parameters.Add("@pDsErro", SqlDbType.VarChar)
                .Parameters("@pDsErro").Value = pDsErro
            End With
        End If

        ' Every exception is discarded, so a failure here never reaches the caller and leaves no
        ' trace.
        Try : cmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the identifier that the LogErros query gives. CInt of Nothing yields 0 when no row
    ''' comes back.
    ''' </summary>
    Function _obterIdLogErros(ByRef BDados As BancoDeDados) As Integer Implements ILogBackupDAL._obterIdLogErros
        Dim SQL As String = LogErrosDALSQL._consultarSQLSelectIdentificador
        Dim cmd As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        Try : Return CInt(cmd.ExecuteScalar)
        Catch ex As SqlClient.SqlException : Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception : Throw ex
        End Try
    End Function

#End Region

End Class
