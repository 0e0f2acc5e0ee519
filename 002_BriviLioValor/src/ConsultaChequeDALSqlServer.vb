' Reads, writes and checks cheque consultation records in SQL Server for the IConsultaChequeDAL
' contract. Each method gets its SQL text from ConsultaChequeDALSQL, builds a SqlCommand on the
' connection held by the BancoDeDados it is given, binds parameters and runs it. Query methods add
' a filter parameter only when its argument is non-zero or non-blank. Write methods bind every
' column of a ConsultaChequeBO and turn zero, empty or Nothing values into DBNull, using commands
' that the helper functions at the end create with their full parameter lists. The class never
' opens, closes or commits the connection, so the caller must supply an open one. Each
' SqlException is wrapped in an ExecuteSqlException built from the command and the error.
Option Explicit On
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.PadraoDeProjeto

''' <summary>
''' Every member is Private, so the class is usable only through the IConsultaChequeDAL interface,
''' and each interface member maps to one method here. The only state is the connection passed in
''' through BDados on each call.
''' </summary>
Public Class ConsultaChequeDALSqlServer
    Implements IConsultaChequeDAL

    ''' <summary>
    ''' Searches consultation records and returns an open data reader over the matching rows. An
    ''' argument left at its default (0, a blank string, or a Date equal to Nothing) binds no
    ''' parameter, so any subset of the filters can be combined. The caller owns the reader and must
    ''' close it. While it is open, the same connection cannot run another command unless multiple
    ''' active result sets are enabled on it.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, _
                                Optional ByVal CdAgencia As Integer = 0, _
                                Optional ByVal CdBanco As Integer = 0, _
                                Optional ByVal CdCgcCpf0 As String = "", _
                                Optional ByVal CdCgcCpf1 As String = "", _
                                Optional ByVal CdCmc7 As String = "", _
                                Optional ByVal CdConta As String = "", _
                                Optional ByVal DtConsulta As Date = Nothing, _
                                Optional ByVal DtVencimentoInicial As Date = Nothing, _
                                Optional ByVal DtVencimentoFinal As Date = Nothing, _
                                Optional ByVal NmIdDocumento As String = "") _
                                As System.Data.Common.DbDataReader Implements IConsultaChequeDAL._consultar
        ' The SQL builder gets the same arguments as the binding code below, so the text it
        ' returns must hold a placeholder for exactly those filters this method binds. If the text
        ' refers to a placeholder that no parameter supplies, SQL Server rejects the statement.
        Dim strSQLSelect As String = ConsultaChequeDALSQL._consultarSQLSelect(CdAgencia, CdBanco, CdCgcCpf0, CdCgcCpf1, CdCmc7, CdConta, DtConsulta, DtVencimentoInicial, DtVencimentoFinal, NmIdDocumento)
        Dim objSqlCommand As New SqlClient.SqlCommand(strSQLSelect, BDados.Conexao)

        ' Zero is the "no filter" value for agency, so agency 0 itself can never be searched for.
        ' For example, CdAgencia = 0 leaves @CdAgencia unbound, while CdAgencia = 15 binds it as
        ' Int 15.
        If CdAgencia <> 0 Then
            With objSqlCommand
                .Parameters.Add("@CdAgencia", SqlDbType.Int)
                .Parameters.Item("@CdAgencia").Value = CdAgencia
            End With
        End If
        If CdBanco <> 0 Then
            With objSqlCommand
                .Parameters.Add("@CdBanco", SqlDbType.Int)
                .Parameters.Item("@CdBanco").Value = CdBanco
            End With
        End If
        ' The blank test trims first, so "   " counts as absent, but the untrimmed value is what
        ' gets bound. A Nothing string raises NullReferenceException at Trim, so callers must pass
        ' "" rather than Nothing for text filters.
        If CdCgcCpf0.Trim() <> "" Then
            With objSqlCommand
                ' No size is given, so SqlClient takes the length from the value that is assigned.
                .Parameters.Add("@CdCgcCpf0", SqlDbType.VarChar)
                .Parameters.Item("@CdCgcCpf0").Value = CdCgcCpf0
            End With
        End If
        If CdCgcCpf1.Trim() <> "" Then
            With objSqlCommand
                .Parameters.Add("@CdCgcCpf1", SqlDbType.VarChar)
                .Parameters.Item("@CdCgcCpf1").Value = CdCgcCpf1
            End With
        End If
        If CdCmc7.Trim() <> "" Then
            With objSqlCommand
                .Parameters.Add("@CdCmc7", SqlDbType.VarChar)
                .Parameters.Item("@CdCmc7").Value = CdCmc7
            End With
        End If
        If CdConta.Trim() <> "" Then
            With objSqlCommand
                .Parameters.Add("@CdConta", SqlDbType.VarChar)
                .Parameters.Item("@CdConta").Value = CdConta
            End With
        End If
        ' For a Date, Nothing means DateTime.MinValue (year 1), so this test skips only the
        ' default date, and any real date, even midnight, is bound. SQL Server's DateTime type
        ' starts in 1753, so a non-default date earlier than that fails when the command runs.
        If DtConsulta <> Nothing Then
            With objSqlCommand
                .Parameters.Add("@DtConsulta", SqlDbType.DateTime)
                .Parameters.Item("@DtConsulta").Value = DtConsulta
            End With
        End If
        ' The maturity range is bound only when both ends are set. If only one end is given,
        ' neither parameter is added, so a half-open range cannot be expressed through this
        ' method.
        If DtVencimentoInicial <> Nothing And DtVencimentoFinal <> Nothing Then
            With objSqlCommand
                .Parameters.Add("@DtVencimentoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtVencimentoFinal", SqlDbType.DateTime)
                .Parameters.Item("@DtVencimentoInicial").Value = DtVencimentoInicial
                .Parameters.Item("@DtVencimentoFinal").Value = DtVencimentoFinal
            End With
        End If
        If NmIdDocumento.Trim() <> "" Then
            With objSqlCommand
                .Parameters.Add("@NmIdDocumento", SqlDbType.VarChar)
                .Parameters.Item("@NmIdDocumento").Value = NmIdDocumento
            End With
        End If
        Try
            ' The returned reader stays attached to BDados.Conexao, and the command object is not
            ' kept anywhere else.
            Return objSqlCommand.ExecuteReader()
        Catch ex As SqlClient.SqlException
            ' Database errors are rethrown as ExecuteSqlException, with a message that
            ' MergeSqlEParametro builds from the command and the error. The original SqlException
            ' is kept as the inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objSqlCommand, ex), ex)
        Catch ex As Exception
            ' Other failures, such as a closed connection, are passed on with their type
            ' unchanged.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fetches records by the four-part key (agency, bank, account, document id) as a data reader
    ''' that the caller must close. It uses the same rule as _consultar: a zero or blank key part
    ''' binds nothing. How a partly blank key matches rows therefore depends on the text from
    ''' _obterSQLSelect. The ByRef arguments are only read, so the caller's variables are never
    ''' changed.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, _
                            ByRef CdAgencia As Integer, _
                            ByRef CdBanco As Integer, _
                            ByRef CdConta As String, _
                            ByRef NmIdDocumento As String) _
                            As System.Data.Common.DbDataReader Implements IConsultaChequeDAL._obter
        ' The same four values go to the SQL builder, so the placeholders it emits must line up
        ' with the conditional bindings below.
        Dim strSQLSelect As String = ConsultaChequeDALSQL._obterSQLSelect(CdAgencia, CdBanco, CdConta, NmIdDocumento)
        Dim objSqlCommand As New SqlClient.SqlCommand(strSQLSelect, BDados.Conexao)

        If CdAgencia <> 0 Then
            With objSqlCommand
                .Parameters.Add("@CdAgencia", SqlDbType.Int)
                .Parameters.Item("@CdAgencia").Value = CdAgencia
            End With
        End If
        If CdBanco <> 0 Then
            With objSqlCommand
                .Parameters.Add("@CdBanco", SqlDbType.Int)
                .Parameters.Item("@CdBanco").Value = CdBanco
            End With
        End If
        ' CdConta and NmIdDocumento must not be Nothing, because Trim is called on them before
        ' anything else.
        If CdConta.Trim() <> "" Then
            With objSqlCommand
                .Parameters.Add("@CdConta", SqlDbType.VarChar)
                .Parameters.Item("@CdConta").Value = CdConta
            End With
        End If
        If NmIdDocumento.Trim() <> "" Then
            With objSqlCommand
                .Parameters.Add("@NmIdDocumento", SqlDbType.VarChar)
                .Parameters.Item("@NmIdDocumento").Value = NmIdDocumento
            End With
        End If
        Try
            ' Errors are handled the same way as in _consultar: SqlException becomes
            ' ExecuteSqlException, and anything else propagates.
            Return objSqlCommand.ExecuteReader()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objSqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inclui o(a) ConsultaCheque.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ConsultaChequeBO As ConsultaChequeBO) _
        Implements IConsultaChequeDAL._incluir
        ' Gets a fresh insert command whose 30 parameters are already declared, then gives each
        ' one a value from the BO. Every parameter needs an explicit Value. A SqlParameter whose
        ' Value is left Nothing is not sent, and SQL Server then reports the placeholder as not
        ' supplied, which is why each branch below falls back to DBNull.Value.
        With BDados
            Dim cmdSqlCommand As Common.DbCommand = _consultarComandoIncluir(.Conexao)
            With ConsultaChequeBO
                'CdAgencia
                If .CdAgencia <> 0 Then
                    ' Agency and bank use 0 as "not set", so a BO with CdAgencia = 0 is stored
                    ' with NULL in Cd_Agencia rather than 0.
                    cmdSqlCommand.Parameters.Item("@Cd_Agencia").Value = .CdAgencia
                Else
                    cmdSqlCommand.Parameters.Item("@Cd_Agencia").Value = DBNull.Value
                End If
                'CdBanco
                If .CdBanco <> 0 Then
                    cmdSqlCommand.Parameters.Item("@Cd_Banco").Value = .CdBanco
                Else
                    cmdSqlCommand.Parameters.Item("@Cd_Banco").Value = DBNull.Value
                End If
                'CdCgcCpf0
                If Not .CdCgcCpf0 Is Nothing Then
                    ' The reference-typed text fields are tested only for Nothing, so an empty
                    ' string is stored as an empty string, not as NULL.
                    cmdSqlCommand.Parameters.Item("@Cd_CgcCpf0").Value = .CdCgcCpf0
                Else
                    cmdSqlCommand.Parameters.Item("@Cd_CgcCpf0").Value = DBNull.Value
                End If
                'CdCgcCpf1
                If Not .CdCgcCpf1 Is Nothing Then
                    cmdSqlCommand.Parameters.Item("@Cd_CgcCpf1").Value = .CdCgcCpf1
                Else
                    cmdSqlCommand.Parameters.Item("@Cd_CgcCpf1").Value = DBNull.Value
                End If
                'CdCmc7
                If Not .CdCmc7 Is Nothing Then
                    cmdSqlCommand.Parameters.Item("@Cd_Cmc7").Value = .CdCmc7
                Else
                    cmdSqlCommand.Parameters.Item("@Cd_Cmc7").Value = DBNull.Value
                End If
                'CdConta
                If .CdConta <> String.Empty Then
                    ' Unlike the other text fields, account and document id are compared with
                    ' String.Empty. VB treats Nothing as equal to an empty string, so both Nothing
                    ' and "" become NULL here.
                    cmdSqlCommand.Parameters.Item("@Cd_Conta").Value = .CdConta
                Else
                    cmdSqlCommand.Parameters.Item("@Cd_Conta").Value = DBNull.Value
                End If
                'CdTipo0
                If Not IsDBNull(.CdTipo0) Then
                    ' IsDBNull is true only when the property returns DBNull.Value itself. Any
                    ' other value, including 0 or False, is bound as it stands.
                    cmdSqlCommand.Parameters.Item("@Cd_Tipo0").Value = .CdTipo0
                Else
                    cmdSqlCommand.Parameters.Item("@Cd_Tipo0").Value = DBNull.Value
                End If
                'CdTipo1
                If Not IsDBNull(.CdTipo1) Then
                    cmdSqlCommand.Parameters.Item("@Cd_Tipo1").Value = .CdTipo1
                Else
                    cmdSqlCommand.Parameters.Item("@Cd_Tipo1").Value = DBNull.Value
                End If
                'DtConsulta
                If .DtConsulta <> Nothing Then
                    ' A consultation date equal to Nothing (DateTime.MinValue) is stored as NULL.
                    ' This also keeps year 1 from reaching SQL Server's DateTime, which would
                    ' reject it.
                    cmdSqlCommand.Parameters.Item("@Dt_Consulta").Value = .DtConsulta
                Else
                    cmdSqlCommand.Parameters.Item("@Dt_Consulta").Value = DBNull.Value
                End If
                'DtVencimento
                If .DtVencimento <> Nothing Then
                    cmdSqlCommand.Parameters.Item("@Dt_Vencimento").Value = .DtVencimento
                Else
                    cmdSqlCommand.Parameters.Item("@Dt_Vencimento").Value = DBNull.Value
                End If
                'FlConsultado
                If Not IsDBNull(.FlConsultado) Then
                    cmdSqlCommand.Parameters.Item("@Fl_Consultado").Value = .FlConsultado
                Else
                    cmdSqlCommand.Parameters.Item("@Fl_Consultado").Value = DBNull.Value
                End If
                'FlReceberCheque
                If Not IsDBNull(.FlReceberCheque) Then
                    cmdSqlCommand.Parameters.Item("@Fl_ReceberCheque").Value = .FlReceberCheque
                Else
                    cmdSqlCommand.Parameters.Item("@Fl_ReceberCheque").Value = DBNull.Value
                End If
                'HrConsulta
                If Not .HrConsulta Is Nothing Then
                    ' HrConsulta goes into the VarChar parameter of size 8 declared in
                    ' _consultarComandoIncluir.
                    cmdSqlCommand.Parameters.Item("@Hr_Consulta").Value = .HrConsulta
                Else
                    cmdSqlCommand.Parameters.Item("@Hr_Consulta").Value = DBNull.Value
                End If
                'IcLiberadoComRestricoes
                If Not IsDBNull(.IcLiberadoComRestricoes) Then
                    cmdSqlCommand.Parameters.Item("@Ic_LiberadoComRestricoes").Value = .IcLiberadoComRestricoes
                Else
                    cmdSqlCommand.Parameters.Item("@Ic_LiberadoComRestricoes").Value = DBNull.Value
                End If
                'IcSincronizado
                If Not IsDBNull(.IcSincronizado) Then
                    cmdSqlCommand.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmdSqlCommand.Parameters.Item("@Ic_Sincronizado").Value = DBNull.Value
                End If
                'NmIdDocumento
                If .NmIdDocumento <> String.Empty Then
                    ' The document id is part of the key used by _excluir and the checksum
                    ' methods. Those methods bind it without this blank-to-NULL rule, so a record
                    ' inserted with "" here is stored with NULL.
                    cmdSqlCommand.Parameters.Item("@Nm_IdDocumento").Value = .NmIdDocumento
                Else
                    cmdSqlCommand.Parameters.Item("@Nm_IdDocumento").Value = DBNull.Value
                End If
                'NmResConsulta0
                If Not .NmResConsulta0 Is Nothing Then
                    cmdSqlCommand.Parameters.Item("@Nm_ResConsulta0").Value = .NmResConsulta0
                Else
                    cmdSqlCommand.Parameters.Item("@Nm_ResConsulta0").Value = DBNull.Value
                End If
                'NmResConsulta1
                If Not .NmResConsulta1 Is Nothing Then
                    cmdSqlCommand.Parameters.Item("@Nm_ResConsulta1").Value = .NmResConsulta1
                Else
                    cmdSqlCommand.Parameters.Item("@Nm_ResConsulta1").Value = DBNull.Value
                End If
                'NoDDD0
                If Not IsDBNull(.NoDDD0) Then
                    cmdSqlCommand.Parameters.Item("@No_DDD0").Value = .NoDDD0
                Else
                    cmdSqlCommand.Parameters.Item("@No_DDD0").Value = DBNull.Value
                End If
                'NoDDD1
                If Not IsDBNull(.NoDDD1) Then
                    cmdSqlCommand.Parameters.Item("@No_DDD1").Value = .NoDDD1
                Else
                    cmdSqlCommand.Parameters.Item("@No_DDD1").Value = DBNull.Value
                End If
                'NoDigitoDocumento
                If Not .NoDigitoDocumento Is Nothing Then
                    ' No_DigitoDocumento is declared as VarChar with size 1 in the command helper.
                    cmdSqlCommand.Parameters.Item("@No_DigitoDocumento").Value = .NoDigitoDocumento
                Else
                    cmdSqlCommand.Parameters.Item("@No_DigitoDocumento").Value = DBNull.Value
                End If
                'NoMaquina
                If Not IsDBNull(.NoMaquina) Then
                    cmdSqlCommand.Parameters.Item("@No_Maquina").Value = .NoMaquina
                Else
                    cmdSqlCommand.Parameters.Item("@No_Maquina").Value = DBNull.Value
                End If
                'NoTelefone0
                If Not IsDBNull(.NoTelefone0) Then
                    cmdSqlCommand.Parameters.Item("@No_Telefone0").Value = .NoTelefone0
                Else
                    cmdSqlCommand.Parameters.Item("@No_Telefone0").Value = DBNull.Value
                End If
                'NoTelefone1
                If Not IsDBNull(.NoTelefone1) Then
                    cmdSqlCommand.Parameters.Item("@No_Telefone1").Value = .NoTelefone1
                Else
                    cmdSqlCommand.Parameters.Item("@No_Telefone1").Value = DBNull.Value
                End If
                'NoTipoConsulta0
                If Not IsDBNull(.NoTipoConsulta0) Then
                    cmdSqlCommand.Parameters.Item("@No_TipoConsulta0").Value = .NoTipoConsulta0
                Else
                    cmdSqlCommand.Parameters.Item("@No_TipoConsulta0").Value = DBNull.Value
                End If
                'NoTipoConsulta1
                If Not IsDBNull(.NoTipoConsulta1) Then
                    cmdSqlCommand.Parameters.Item("@No_TipoConsulta1").Value = .NoTipoConsulta1
                Else
                    cmdSqlCommand.Parameters.Item("@No_TipoConsulta1").Value = DBNull.Value
                End If
                'TpConsulta0
                If Not .TpConsulta0 Is Nothing Then
                    cmdSqlCommand.Parameters.Item("@Tp_Consulta0").Value = .TpConsulta0
                Else
                    cmdSqlCommand.Parameters.Item("@Tp_Consulta0").Value = DBNull.Value
                End If
                'TpConsulta1
                If Not .TpConsulta1 Is Nothing Then
                    cmdSqlCommand.Parameters.Item("@Tp_Consulta1").Value = .TpConsulta1
                Else
                    cmdSqlCommand.Parameters.Item("@Tp_Consulta1").Value = DBNull.Value
                End If
                'TpOperacao
                If Not IsDBNull(.TpOperacao) Then
                    cmdSqlCommand.Parameters.Item("@Tp_Operacao").Value = .TpOperacao
                Else
                    cmdSqlCommand.Parameters.Item("@Tp_Operacao").Value = DBNull.Value
                End If
                'VlCheque
                If Not IsDBNull(.VlCheque) Then
                    ' Vl_Cheque is declared as Decimal with size 15, and no precision or scale is
                    ' set on the parameter.
                    cmdSqlCommand.Parameters.Item("@Vl_Cheque").Value = .VlCheque
                Else
                    cmdSqlCommand.Parameters.Item("@Vl_Cheque").Value = DBNull.Value
                End If
            End With
            Try
                ' The affected-row count from ExecuteNonQuery is not read, so the method returns
                ' normally whatever number of rows the statement touched.
                cmdSqlCommand.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                ' Same wrapping as the query methods: the ExecuteSqlException message carries the
                ' SQL merged with the bound values, which helps when tracing which column value
                ' was rejected.
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSqlCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Altera o(a) ConsultaCheque.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ConsultaChequeBO As ConsultaChequeBO) _
        Implements IConsultaChequeDAL._alterar
        With BDados
            ' Binds the BO exactly as _incluir does, but on the update command. Both commands
            ' declare the same 30 parameter names, so a new column must be added to both command
            ' helpers, to both binding blocks and to both SQL texts.
            Dim cmdSqlCommand As Common.DbCommand = _consultarComandoAtualizar(.Conexao)
            With ConsultaChequeBO
                'CdAgencia
                If .CdAgencia <> 0 Then
                    ' The key columns go through the same zero/blank-to-NULL mapping as the data
                    ' columns. Whatever placeholders the update text uses to select the row
                    ' therefore receive NULL when agency or bank is 0.
                    cmdSqlCommand.Parameters.Item("@Cd_Agencia").Value = .CdAgencia
                Else
                    cmdSqlCommand.Parameters.Item("@Cd_Agencia").Value = DBNull.Value
                End If
                'CdBanco
                If .CdBanco <> 0 Then
                    cmdSqlCommand.Parameters.Item("@Cd_Banco").Value = .CdBanco
                Else
                    cmdSqlCommand.Parameters.Item("@Cd_Banco").Value = DBNull.Value
                End If
                'CdCgcCpf0
                If Not .CdCgcCpf0 Is Nothing Then
                    cmdSqlCommand.Parameters.Item("@Cd_CgcCpf0").Value = .CdCgcCpf0
                Else
                    cmdSqlCommand.Parameters.Item("@Cd_CgcCpf0").Value = DBNull.Value
                End If
                'CdCgcCpf1
                If Not .CdCgcCpf1 Is Nothing Then
                    cmdSqlCommand.Parameters.Item("@Cd_CgcCpf1").Value = .CdCgcCpf1
                Else
                    cmdSqlCommand.Parameters.Item("@Cd_CgcCpf1").Value = DBNull.Value
                End If
                'CdCmc7
                If Not .CdCmc7 Is Nothing Then
                    cmdSqlCommand.Parameters.Item("@Cd_Cmc7").Value = .CdCmc7
                Else
                    cmdSqlCommand.Parameters.Item("@Cd_Cmc7").Value = DBNull.Value
                End If
                'CdConta
                If .CdConta <> String.Empty Then
                    ' As in _incluir, Nothing and "" both become NULL for the account, because VB
                    ' compares Nothing equal to String.Empty.
                    cmdSqlCommand.Parameters.Item("@Cd_Conta").Value = .CdConta
                Else
                    cmdSqlCommand.Parameters.Item("@Cd_Conta").Value = DBNull.Value
                End If
                'CdTipo0
                If Not IsDBNull(.CdTipo0) Then
                    cmdSqlCommand.Parameters.Item("@Cd_Tipo0").Value = .CdTipo0
                Else
                    cmdSqlCommand.Parameters.Item("@Cd_Tipo0").Value = DBNull.Value
                End If
                'CdTipo1
                If Not IsDBNull(.CdTipo1) Then
                    cmdSqlCommand.Parameters.Item("@Cd_Tipo1").Value = .CdTipo1
                Else
                    cmdSqlCommand.Parameters.Item("@Cd_Tipo1").Value = DBNull.Value
                End If
                'DtConsulta
                If .DtConsulta <> Nothing Then
                    cmdSqlCommand.Parameters.Item("@Dt_Consulta").Value = .DtConsulta
                Else
                    cmdSqlCommand.Parameters.Item("@Dt_Consulta").Value = DBNull.Value
                End If
                'DtVencimento
                If .DtVencimento <> Nothing Then
                    cmdSqlCommand.Parameters.Item("@Dt_Vencimento").Value = .DtVencimento
                Else
                    cmdSqlCommand.Parameters.Item("@Dt_Vencimento").Value = DBNull.Value
                End If
                'FlConsultado
                If Not IsDBNull(.FlConsultado) Then
                    cmdSqlCommand.Parameters.Item("@Fl_Consultado").Value = .FlConsultado
                Else
                    cmdSqlCommand.Parameters.Item("@Fl_Consultado").Value = DBNull.Value
                End If
                'FlReceberCheque
                If Not IsDBNull(.FlReceberCheque) Then
                    cmdSqlCommand.Parameters.Item("@Fl_ReceberCheque").Value = .FlReceberCheque
                Else
                    cmdSqlCommand.Parameters.Item("@Fl_ReceberCheque").Value = DBNull.Value
                End If
                'HrConsulta
                If Not .HrConsulta Is Nothing Then
                    ' Only Nothing maps to NULL for the time text, so "" is written as an empty
                    ' string.
                    cmdSqlCommand.Parameters.Item("@Hr_Consulta").Value = .HrConsulta
                Else
                    cmdSqlCommand.Parameters.Item("@Hr_Consulta").Value = DBNull.Value
                End If
                'IcLiberadoComRestricoes
                If Not IsDBNull(.IcLiberadoComRestricoes) Then
                    cmdSqlCommand.Parameters.Item("@Ic_LiberadoComRestricoes").Value = .IcLiberadoComRestricoes
                Else
                    cmdSqlCommand.Parameters.Item("@Ic_LiberadoComRestricoes").Value = DBNull.Value
                End If
                'IcSincronizado
                If Not IsDBNull(.IcSincronizado) Then
                    cmdSqlCommand.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmdSqlCommand.Parameters.Item("@Ic_Sincronizado").Value = DBNull.Value
                End If
                'NmIdDocumento
                If .NmIdDocumento <> String.Empty Then
                    cmdSqlCommand.Parameters.Item("@Nm_IdDocumento").Value = .NmIdDocumento
                Else
                    cmdSqlCommand.Parameters.Item("@Nm_IdDocumento").Value = DBNull.Value
                End If
                'NmResConsulta0
                If Not .NmResConsulta0 Is Nothing Then
                    cmdSqlCommand.Parameters.Item("@Nm_ResConsulta0").Value = .NmResConsulta0
                Else
                    cmdSqlCommand.Parameters.Item("@Nm_ResConsulta0").Value = DBNull.Value
                End If
                'NmResConsulta1
                If Not .NmResConsulta1 Is Nothing Then
                    cmdSqlCommand.Parameters.Item("@Nm_ResConsulta1").Value = .NmResConsulta1
                Else
                    cmdSqlCommand.Parameters.Item("@Nm_ResConsulta1").Value = DBNull.Value
                End If
                'NoDDD0
                If Not IsDBNull(.NoDDD0) Then
                    cmdSqlCommand.Parameters.Item("@No_DDD0").Value = .NoDDD0
                Else
                    cmdSqlCommand.Parameters.Item("@No_DDD0").Value = DBNull.Value
                End If
                'NoDDD1
                If Not IsDBNull(.NoDDD1) Then
                    cmdSqlCommand.Parameters.Item("@No_DDD1").Value = .NoDDD1
                Else
                    cmdSqlCommand.Parameters.Item("@No_DDD1").Value = DBNull.Value
                End If
                'NoDigitoDocumento
                If Not .NoDigitoDocumento Is Nothing Then
                    cmdSqlCommand.Parameters.Item("@No_DigitoDocumento").Value = .NoDigitoDocumento
                Else
                    cmdSqlCommand.Parameters.Item("@No_DigitoDocumento").Value = DBNull.Value
                End If
                'NoMaquina
                If Not IsDBNull(.NoMaquina) Then
                    cmdSqlCommand.Parameters.Item("@No_Maquina").Value = .NoMaquina
                Else
                    cmdSqlCommand.Parameters.Item("@No_Maquina").Value = DBNull.Value
                End If
                'NoTelefone0
                If Not IsDBNull(.NoTelefone0) Then
                    cmdSqlCommand.Parameters.Item("@No_Telefone0").Value = .NoTelefone0
                Else
                    cmdSqlCommand.Parameters.Item("@No_Telefone0").Value = DBNull.Value
                End If
                'NoTelefone1
                If Not IsDBNull(.NoTelefone1) Then
                    cmdSqlCommand.Parameters.Item("@No_Telefone1").Value = .NoTelefone1
                Else
                    cmdSqlCommand.Parameters.Item("@No_Telefone1").Value = DBNull.Value
                End If
                'NoTipoConsulta0
                If Not IsDBNull(.NoTipoConsulta0) Then
                    cmdSqlCommand.Parameters.Item("@No_TipoConsulta0").Value = .NoTipoConsulta0
                Else
                    cmdSqlCommand.Parameters.Item("@No_TipoConsulta0").Value = DBNull.Value
                End If
                'NoTipoConsulta1
                If Not IsDBNull(.NoTipoConsulta1) Then
                    cmdSqlCommand.Parameters.Item("@No_TipoConsulta1").Value = .NoTipoConsulta1
                Else
                    cmdSqlCommand.Parameters.Item("@No_TipoConsulta1").Value = DBNull.Value
                End If
                'TpConsulta0
                If Not .TpConsulta0 Is Nothing Then
                    cmdSqlCommand.Parameters.Item("@Tp_Consulta0").Value = .TpConsulta0
                Else
                    cmdSqlCommand.Parameters.Item("@Tp_Consulta0").Value = DBNull.Value
                End If
                'TpConsulta1
                If Not .TpConsulta1 Is Nothing Then
                    cmdSqlCommand.Parameters.Item("@Tp_Consulta1").Value = .TpConsulta1
                Else
                    cmdSqlCommand.Parameters.Item("@Tp_Consulta1").Value = DBNull.Value
                End If
                'TpOperacao
                If Not IsDBNull(.TpOperacao) Then
                    cmdSqlCommand.Parameters.Item("@Tp_Operacao").Value = .TpOperacao
                Else
                    cmdSqlCommand.Parameters.Item("@Tp_Operacao").Value = DBNull.Value
                End If
                'VlCheque
                If Not IsDBNull(.VlCheque) Then
                    cmdSqlCommand.Parameters.Item("@Vl_Cheque").Value = .VlCheque
                Else
                    cmdSqlCommand.Parameters.Item("@Vl_Cheque").Value = DBNull.Value
                End If
            End With
            Try
                ' An update that matches no row completes without any error being raised, because
                ' the row count is ignored.
                cmdSqlCommand.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSqlCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Deletes by the four-part key. The values are bound exactly as passed: no trimming and no
    ''' zero/blank-to-NULL mapping. CdAgencia = 0 is therefore sent as the integer 0, and CdConta =
    ''' "" as an empty string.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, _
                         ByRef CdAgencia As Integer, _
                         ByRef CdBanco As Integer, _
                         ByRef CdConta As String, _
                         ByRef NmIdDocumento As String) _
                         Implements IConsultaChequeDAL._excluir
        With BDados
            ' The helper returns a delete command with the four key parameters declared but no
            ' values set.
            Dim cmdSqlCommand As Common.DbCommand = _
                    _consultarComandoExcluir(.Conexao, CdAgencia, CdBanco, CdConta, NmIdDocumento)
            ' Assigning by name works only because _consultarComandoExcluir declared these names.
            ' They must also match the placeholders in the text from _consultarSQLDelete. A
            ' Nothing string here leaves that parameter without a value.
            cmdSqlCommand.Parameters.Item("@Cd_Agencia").Value = CdAgencia
            cmdSqlCommand.Parameters.Item("@Cd_Banco").Value = CdBanco
            cmdSqlCommand.Parameters.Item("@Cd_Conta").Value = CdConta
            cmdSqlCommand.Parameters.Item("@Nm_IdDocumento").Value = NmIdDocumento
            Try
                ' The number of deleted rows is not checked, so deleting a missing key returns
                ' normally.
                cmdSqlCommand.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSqlCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Reports whether a record exists for the key. It runs the builder's SELECT with ExecuteScalar
    ''' and looks only at the first column of the first row. Filters are bound under the same
    ''' zero/blank rules as _obter.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, _
                             ByRef CdAgencia As Integer, _
                             ByRef CdBanco As Integer, _
                             ByRef CdConta As String, _
                             ByRef NmIdDocumento As String) As Boolean Implements IConsultaChequeDAL._existe
        ' The builder receives the same key values, so its placeholders must match the conditional
        ' bindings that follow.
        Dim strSQLSelect As String = ConsultaChequeDALSQL._existeSQLSelect(CdAgencia, CdBanco, CdConta, NmIdDocumento)
        Dim objSqlCommand As New SqlClient.SqlCommand(strSQLSelect, BDados.Conexao)
        Dim strResultado As String
        If CdAgencia <> 0 Then
            With objSqlCommand
                .Parameters.Add("@CdAgencia", SqlDbType.Int)
                .Parameters.Item("@CdAgencia").Value = CdAgencia
            End With
        End If
        If CdBanco <> 0 Then
            With objSqlCommand
                .Parameters.Add("@CdBanco", SqlDbType.Int)
                .Parameters.Item("@CdBanco").Value = CdBanco
            End With
        End If
        If CdConta.Trim() <> "" Then
            With objSqlCommand
                .Parameters.Add("@CdConta", SqlDbType.VarChar)
                .Parameters.Item("@CdConta").Value = CdConta
            End With
        End If
        If NmIdDocumento.Trim() <> "" Then
            With objSqlCommand
                .Parameters.Add("@NmIdDocumento", SqlDbType.VarChar)
                .Parameters.Item("@NmIdDocumento").Value = NmIdDocumento
            End With
        End If
        Try
            ' ExecuteScalar returns Nothing when no row comes back. CStr keeps it Nothing, and VB
            ' treats Nothing as equal to "", so no row gives False. A numeric first column
            ' converts to text, so a count of 0 becomes "0", which is non-empty and gives True.
            ' Absence must therefore show up as no row, not as a zero count.
            strResultado = CStr(objSqlCommand.ExecuteScalar())
            If strResultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objSqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Consulta o ultimo identificador a cada inserção.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IConsultaChequeDAL._consultarIdentificador
        ' CInt of the scalar gives the identifier. When no row is returned, ExecuteScalar yields
        ' Nothing and CInt turns it into 0.
        Dim strSQLSelect As String = ConsultaChequeDALSQL._consultarSQLSelectIdentificador()
        Dim objSqlCommand As New SqlClient.SqlCommand(strSQLSelect, BDados.Conexao)
        Try
            Return CInt(objSqlCommand.ExecuteScalar())
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objSqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the integer the checksum query yields for one key. The key parts are bound under the
    ''' same zero/blank rules as _obter.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                                      ByRef CdAgencia As Integer, _
                                      ByRef CdBanco As Integer, _
                                      ByRef CdConta As String, _
                                      ByRef NmIdDocumento As String) As Integer Implements IConsultaChequeDAL._obterNoCheckSum
        ' The SQL text is built from the same four values, so its placeholders must match the
        ' bindings below.
        Dim strSQLSelect As String = ConsultaChequeDALSQL._obterNoCheckSumSQLSelect(CdAgencia, CdBanco, CdConta, NmIdDocumento)
        Dim objSqlCommand As New SqlClient.SqlCommand(strSQLSelect, BDados.Conexao)

        If CdAgencia <> 0 Then
            With objSqlCommand
                .Parameters.Add("@CdAgencia", SqlDbType.Int)
                .Parameters.Item("@CdAgencia").Value = CdAgencia
            End With
        End If
        If CdBanco <> 0 Then
            With objSqlCommand
                .Parameters.Add("@CdBanco", SqlDbType.Int)
                .Parameters.Item("@CdBanco").Value = CdBanco
            End With
        End If
        If CdConta.Trim() <> "" Then
            With objSqlCommand
                .Parameters.Add("@CdConta", SqlDbType.VarChar)
                .Parameters.Item("@CdConta").Value = CdConta
            End With
        End If
        If NmIdDocumento.Trim() <> "" Then
            With objSqlCommand
                .Parameters.Add("@NmIdDocumento", SqlDbType.VarChar)
                .Parameters.Item("@NmIdDocumento").Value = NmIdDocumento
            End With
        End If
        Try
            ' The query runs once for the DBNull test and a second time for the value, so each
            ' call costs two round trips. A NULL result returns 0. No row also returns 0, because
            ' IsDBNull(Nothing) is False and CInt(Nothing) is 0.
            If IsDBNull(objSqlCommand.ExecuteScalar()) Then
                Return 0
            Else
                Return CInt(objSqlCommand.ExecuteScalar())
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objSqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-record checksum update for the key held in the BO. Here account and document id
    ''' use the Nothing test, not the String.Empty test. A BO with CdConta = "" is therefore bound
    ''' as an empty string here, whereas _incluir and _alterar store it as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                                ByRef ConsultaChequeBO As ConsultaChequeBO) _
        Implements IConsultaChequeDAL._atualizarCheckSumDeRegistroPAF
        With BDados
            ' The helper declares only the four key parameters, and every one of them gets a value
            ' below, either the BO value or DBNull.
            Dim cmdSqlCommand As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(.Conexao)
            With ConsultaChequeBO
                'CdAgencia
                If .CdAgencia <> 0 Then
                    ' Agency and bank use 0 as "not set", as in the write methods, so 0 is sent as
                    ' NULL.
                    cmdSqlCommand.Parameters.Item("@Cd_Agencia").Value = .CdAgencia
                Else
                    cmdSqlCommand.Parameters.Item("@Cd_Agencia").Value = DBNull.Value
                End If
                'CdBanco
                If .CdBanco <> 0 Then
                    cmdSqlCommand.Parameters.Item("@Cd_Banco").Value = .CdBanco
                Else
                    cmdSqlCommand.Parameters.Item("@Cd_Banco").Value = DBNull.Value
                End If
                'CdConta
                If Not .CdConta Is Nothing Then
                    cmdSqlCommand.Parameters.Item("@Cd_Conta").Value = .CdConta
                Else
                    cmdSqlCommand.Parameters.Item("@Cd_Conta").Value = DBNull.Value
                End If
                'NmIdDocumento
                If Not .NmIdDocumento Is Nothing Then
                    cmdSqlCommand.Parameters.Item("@Nm_IdDocumento").Value = .NmIdDocumento
                Else
                    cmdSqlCommand.Parameters.Item("@Nm_IdDocumento").Value = DBNull.Value
                End If
            End With
            Try
                ' The affected-row count is ignored, so a key that matches nothing completes
                ' without error.
                cmdSqlCommand.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSqlCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update. The statement takes no parameters, so nothing from the
    ''' caller affects which rows it touches.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) _
        Implements IConsultaChequeDAL._atualizarCheckSumDeTabelaPAF
        With BDados
            Dim cmdSqlCommand As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
            Try
                cmdSqlCommand.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSqlCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when the scalar from the validation query compares equal to 0. For
    ''' example, a result of 0 gives True and a result of 3 gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IConsultaChequeDAL._validarCheckSumDeTabelaPAF
        Dim strSQLSelect As String = ConsultaChequeDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim objSqlCommand As New SqlClient.SqlCommand(strSQLSelect, BDados.Conexao)
        Dim result As Boolean = False
        Try
            ' Comparing the Object from ExecuteScalar with 0 is late-bound, so this line compiles
            ' only with Option Strict off. The conversion follows VB's runtime comparison rules.
            If objSqlCommand.ExecuteScalar = 0 Then
                result = True
            End If
            Return result
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objSqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates the checksum of the single record whose key is in the BO. It returns True only
    ''' when the scalar compares equal to 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                                   ByRef ConsultaChequeBO As ConsultaChequeBO) As Boolean _
        Implements IConsultaChequeDAL._validarCheckSumDeRegistroPAF
        ' The builder takes no arguments, so the text is fixed and always has all four key
        ' placeholders. This is why every parameter below is always bound, with DBNull standing in
        ' for a missing part.
        Dim strSQLSelect As String = ConsultaChequeDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim objSqlCommand As New SqlClient.SqlCommand(strSQLSelect, BDados.Conexao)

        ' result starts as False, a Boolean's default, so any scalar other than 0 leaves the
        ' method returning False.
        Dim result As Boolean

        With objSqlCommand
            ' These parameters are declared inline instead of through a helper. They use the
            ' underscore names of the write commands, not the @CdAgencia form of the query
            ' methods, because they must match the placeholders in
            ' _selectValidarCheckSumDeRegistroPAFSQL.
            .Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
            .Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
            .Parameters.Add("@Cd_Conta", SqlDbType.VarChar, 20, "Cd_Conta")
            .Parameters.Add("@Nm_IdDocumento", SqlDbType.VarChar, 20, "Nm_IdDocumento")
        End With

        With ConsultaChequeBO
            'CdAgencia
            If .CdAgencia <> 0 Then
                objSqlCommand.Parameters.Item("@Cd_Agencia").Value = .CdAgencia
            Else
                objSqlCommand.Parameters.Item("@Cd_Agencia").Value = DBNull.Value
            End If
            'CdBanco
            If .CdBanco <> 0 Then
                objSqlCommand.Parameters.Item("@Cd_Banco").Value = .CdBanco
            Else
                objSqlCommand.Parameters.Item("@Cd_Banco").Value = DBNull.Value
            End If
            'CdConta
            If Not .CdConta Is Nothing Then
                objSqlCommand.Parameters.Item("@Cd_Conta").Value = .CdConta
            Else
                objSqlCommand.Parameters.Item("@Cd_Conta").Value = DBNull.Value
            End If
            'NmIdDocumento
            If Not .NmIdDocumento Is Nothing Then
                objSqlCommand.Parameters.Item("@Nm_IdDocumento").Value = .NmIdDocumento
            Else
                objSqlCommand.Parameters.Item("@Nm_IdDocumento").Value = DBNull.Value
            End If
        End With

        Try
            ' The comparison is late-bound in the same way as in the table-level check, so the
            ' same VB runtime rules decide what counts as 0.
            If objSqlCommand.ExecuteScalar = 0 Then
                result = True
            End If
            Return result
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objSqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Tells whether the cheque identified by the key may be received, based on the stored
    ''' consultation. Unlike the sibling methods, its arguments are ByVal. Filters are bound under
    ''' the same zero/blank rules, and text arguments must not be Nothing because of Trim.
    ''' </summary>
    Private Function _verificarSePodeReceberCheque(ByRef BDados As BancoDeDados, _
                                                   ByVal CdAgencia As Integer, _
                                                   ByVal CdBanco As Integer, _
                                                   ByVal CdConta As String, _
                                                   ByVal NmIdDocumento As String) _
                                                   As Boolean Implements IConsultaChequeDAL._verificarSePodeReceberCheque
        ' The builder gets the same four values, so its placeholders must match the conditional
        ' bindings below.
        Dim strSQLSelect As String = ConsultaChequeDALSQL._verificarSePodeReceberChequeSQL(CdAgencia, CdBanco, CdConta, NmIdDocumento)
        Dim objSqlCommand As New SqlClient.SqlCommand(strSQLSelect, BDados.Conexao)
        If CdAgencia <> 0 Then
            With objSqlCommand
                .Parameters.Add("@CdAgencia", SqlDbType.Int)
                .Parameters.Item("@CdAgencia").Value = CdAgencia
            End With
        End If
        If CdBanco <> 0 Then
            With objSqlCommand
                .Parameters.Add("@CdBanco", SqlDbType.Int)
                .Parameters.Item("@CdBanco").Value = CdBanco
            End With
        End If
        If CdConta.Trim() <> "" Then
            With objSqlCommand
                .Parameters.Add("@CdConta", SqlDbType.VarChar)
                .Parameters.Item("@CdConta").Value = CdConta
            End With
        End If
        If NmIdDocumento.Trim() <> "" Then
            With objSqlCommand
                .Parameters.Add("@NmIdDocumento", SqlDbType.VarChar)
                .Parameters.Item("@NmIdDocumento").Value = NmIdDocumento
            End With
        End If
        Try
            ' A NULL result raises ErroConsultaChequeException, which tells the user to consult
            ' the cheque first. No row at all returns Nothing, which IsDBNull does not detect, and
            ' CBool(Nothing) is False, so a missing row returns False instead of the exception.
            If IsDBNull(objSqlCommand.ExecuteScalar) Then
                Throw New ErroConsultaChequeException("Não existe nenhuma consulta para este cheque 'Primeiro tem que consultar o mesmo'")
            Else
                ' The query runs a second time here to obtain the value. CBool maps any non-zero
                ' number to True, so 1 gives True and 0 gives False.
                Return CBool(objSqlCommand.ExecuteScalar)
            End If

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objSqlCommand, ex), ex)
        Catch ex As Exception
            ' ErroConsultaChequeException is not a SqlException, so when it is thrown inside the
            ' Try it lands in this general Catch and is rethrown to the caller as the same
            ' exception type.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Creates the insert command with all 30 column parameters declared and no values. _incluir
    ''' must set every one before running it. The fourth argument names a source column, which only
    ''' a data adapter uses; the values here are always assigned directly. The sizes given for Int,
    ''' Bit and DateTime have no effect, because those types are fixed length.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        ' The parameter names declared below must match the placeholders in the text from
        ' _consultarSQLInsert, one for one.
        Dim strSQL As String = ConsultaChequeDALSQL._consultarSQLInsert()
        Dim cmdSqlCommand As New SqlClient.SqlCommand(strSQL, conexao)
        With cmdSqlCommand
            .Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
            .Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
            .Parameters.Add("@Cd_CgcCpf0", SqlDbType.VarChar, 18, "Cd_CgcCpf0")
            .Parameters.Add("@Cd_CgcCpf1", SqlDbType.VarChar, 18, "Cd_CgcCpf1")
            .Parameters.Add("@Cd_Cmc7", SqlDbType.VarChar, 30, "Cd_Cmc7")
            .Parameters.Add("@Cd_Conta", SqlDbType.VarChar, 20, "Cd_Conta")
            .Parameters.Add("@Cd_Tipo0", SqlDbType.Int, 10, "Cd_Tipo0")
            .Parameters.Add("@Cd_Tipo1", SqlDbType.Int, 10, "Cd_Tipo1")
            .Parameters.Add("@Dt_Consulta", SqlDbType.DateTime, 10, "Dt_Consulta")
            .Parameters.Add("@Dt_Vencimento", SqlDbType.DateTime, 10, "Dt_Vencimento")
            .Parameters.Add("@Fl_Consultado", SqlDbType.Bit, 6, "Fl_Consultado")
            .Parameters.Add("@Fl_ReceberCheque", SqlDbType.Bit, 6, "Fl_ReceberCheque")
            .Parameters.Add("@Hr_Consulta", SqlDbType.VarChar, 8, "Hr_Consulta")
            .Parameters.Add("@Ic_LiberadoComRestricoes", SqlDbType.Bit, 6, "Ic_LiberadoComRestricoes")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_IdDocumento", SqlDbType.VarChar, 20, "Nm_IdDocumento")
            .Parameters.Add("@Nm_ResConsulta0", SqlDbType.VarChar, 255, "Nm_ResConsulta0")
            .Parameters.Add("@Nm_ResConsulta1", SqlDbType.VarChar, 255, "Nm_ResConsulta1")
            .Parameters.Add("@No_DDD0", SqlDbType.Int, 10, "No_DDD0")
            .Parameters.Add("@No_DDD1", SqlDbType.Int, 10, "No_DDD1")
            .Parameters.Add("@No_DigitoDocumento", SqlDbType.VarChar, 1, "No_DigitoDocumento")
            .Parameters.Add("@No_Maquina", SqlDbType.Int, 10, "No_Maquina")
            .Parameters.Add("@No_Telefone0", SqlDbType.Int, 10, "No_Telefone0")
            .Parameters.Add("@No_Telefone1", SqlDbType.Int, 10, "No_Telefone1")
            .Parameters.Add("@No_TipoConsulta0", SqlDbType.Int, 10, "No_TipoConsulta0")
            .Parameters.Add("@No_TipoConsulta1", SqlDbType.Int, 10, "No_TipoConsulta1")
            .Parameters.Add("@Tp_Consulta0", SqlDbType.VarChar, 1, "Tp_Consulta0")
            .Parameters.Add("@Tp_Consulta1", SqlDbType.VarChar, 1, "Tp_Consulta1")
            .Parameters.Add("@Tp_Operacao", SqlDbType.Int, 10, "Tp_Operacao")
            ' Vl_Cheque gets only a size of 15; the parameter's precision and scale are left
            ' unset.
            .Parameters.Add("@Vl_Cheque", SqlDbType.Decimal, 15, "Vl_Cheque")
        End With
        Return cmdSqlCommand
    End Function

    ''' <summary>
    ''' Builds the update command with the same 30 names, types and sizes as the insert helper. The
    ''' two lists must stay in step, because _alterar and _incluir fill them with identical code.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        ' The names declared below must match the placeholders in _consultarSQLUpdate, including
        ' the key columns the update uses to find its row.
        Dim strSQL As String = ConsultaChequeDALSQL._consultarSQLUpdate()
        Dim cmdSqlCommand As New SqlClient.SqlCommand(strSQL, conexao)
        With cmdSqlCommand
            .Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
            .Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
            .Parameters.Add("@Cd_CgcCpf0", SqlDbType.VarChar, 18, "Cd_CgcCpf0")
            .Parameters.Add("@Cd_CgcCpf1", SqlDbType.VarChar, 18, "Cd_CgcCpf1")
            .Parameters.Add("@Cd_Cmc7", SqlDbType.VarChar, 30, "Cd_Cmc7")
            .Parameters.Add("@Cd_Conta", SqlDbType.VarChar, 20, "Cd_Conta")
            .Parameters.Add("@Cd_Tipo0", SqlDbType.Int, 10, "Cd_Tipo0")
            .Parameters.Add("@Cd_Tipo1", SqlDbType.Int, 10, "Cd_Tipo1")
            .Parameters.Add("@Dt_Consulta", SqlDbType.DateTime, 10, "Dt_Consulta")
            .Parameters.Add("@Dt_Vencimento", SqlDbType.DateTime, 10, "Dt_Vencimento")
            .Parameters.Add("@Fl_Consultado", SqlDbType.Bit, 6, "Fl_Consultado")
            .Parameters.Add("@Fl_ReceberCheque", SqlDbType.Bit, 6, "Fl_ReceberCheque")
            .Parameters.Add("@Hr_Consulta", SqlDbType.VarChar, 8, "Hr_Consulta")
            .Parameters.Add("@Ic_LiberadoComRestricoes", SqlDbType.Bit, 6, "Ic_LiberadoComRestricoes")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_IdDocumento", SqlDbType.VarChar, 20, "Nm_IdDocumento")
            .Parameters.Add("@Nm_ResConsulta0", SqlDbType.VarChar, 255, "Nm_ResConsulta0")
            .Parameters.Add("@Nm_ResConsulta1", SqlDbType.VarChar, 255, "Nm_ResConsulta1")
            .Parameters.Add("@No_DDD0", SqlDbType.Int, 10, "No_DDD0")
            .Parameters.Add("@No_DDD1", SqlDbType.Int, 10, "No_DDD1")
            .Parameters.Add("@No_DigitoDocumento", SqlDbType.VarChar, 1, "No_DigitoDocumento")
            .Parameters.Add("@No_Maquina", SqlDbType.Int, 10, "No_Maquina")
            .Parameters.Add("@No_Telefone0", SqlDbType.Int, 10, "No_Telefone0")
            .Parameters.Add("@No_Telefone1", SqlDbType.Int, 10, "No_Telefone1")
            .Parameters.Add("@No_TipoConsulta0", SqlDbType.Int, 10, "No_TipoConsulta0")
            .Parameters.Add("@No_TipoConsulta1", SqlDbType.Int, 10, "No_TipoConsulta1")
            .Parameters.Add("@Tp_Consulta0", SqlDbType.VarChar, 1, "Tp_Consulta0")
            .Parameters.Add("@Tp_Consulta1", SqlDbType.VarChar, 1, "Tp_Consulta1")
            .Parameters.Add("@Tp_Operacao", SqlDbType.Int, 10, "Tp_Operacao")
            .Parameters.Add("@Vl_Cheque", SqlDbType.Decimal, 15, "Vl_Cheque")
        End With
        Return cmdSqlCommand
    End Function

    ''' <summary>
    ''' Declares the four key parameters for the delete statement, and _excluir sets their values
    ''' afterwards. Account and document id are VarChar of size 20, and agency and bank are Int.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, _
                                              ByRef CdAgencia As Integer, _
                                              ByRef CdBanco As Integer, _
                                              ByRef CdConta As String, _
                                              ByRef NmIdDocumento As String) As Common.DbCommand
        ' The delete text comes from _consultarSQLDelete and must use exactly these four
        ' placeholder names.
        Dim strSQL As String = ConsultaChequeDALSQL._consultarSQLDelete()
        Dim cmdSqlCommand As New SqlClient.SqlCommand(strSQL, conexao)
        With cmdSqlCommand
            .Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
            .Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
            .Parameters.Add("@Cd_Conta", SqlDbType.VarChar, 20, "Cd_Conta")
            .Parameters.Add("@Nm_IdDocumento", SqlDbType.VarChar, 20, "Nm_IdDocumento")
        End With
        Return cmdSqlCommand
    End Function

    ''' <summary>
    ''' Prepares the per-record checksum update with the four key parameters, which
    ''' _atualizarCheckSumDeRegistroPAF fills from the BO. The names must match
    ''' _selectUpDateCheckSumDeRegistroPAFSQL.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQL As String = ConsultaChequeDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmdSqlCommand As New SqlClient.SqlCommand(strSQL, conexao)
        With cmdSqlCommand
            .Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
            .Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
            .Parameters.Add("@Cd_Conta", SqlDbType.VarChar, 20, "Cd_Conta")
            .Parameters.Add("@Nm_IdDocumento", SqlDbType.VarChar, 20, "Nm_IdDocumento")
        End With
        Return cmdSqlCommand
    End Function

    ''' <summary>
    ''' Creates the table-wide checksum update with no parameters, because its SQL text is fixed.
    ''' _atualizarCheckSumDeTabelaPAF runs the command exactly as it is returned here.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQL As String = ConsultaChequeDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmdSqlCommand As New SqlClient.SqlCommand(strSQL, conexao)
        Return cmdSqlCommand
    End Function

End Class
