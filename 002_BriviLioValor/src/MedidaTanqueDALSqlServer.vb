' Reads and writes tank measurement rows in SQL Server, where each row is identified by a
' centimetre value together with a measurement type and also holds a litre value and a sync flag.
' Every operation receives a BancoDeDados whose connection must already be open, takes its SQL
' text from MedidaTanqueDALSQL, binds parameters and runs the command on that connection. Insert,
' update, delete and row checksum updates get a command with its parameters already declared from
' a private builder, and the caller's values are filled in afterwards. The PAF region refreshes
' and validates checksums for one row or for the whole table. A SqlException from any command is
' rethrown as ExecuteSqlException, carrying the original as its inner exception.
Option Explicit On
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class MedidaTanqueDALSqlServer
    Implements IMedidaTanqueDAL

#Region "Metodos DAL base"

    ''' <summary>
    ''' Consulta uma coleção de entidades usando informações fornecidas como parâmetros.
    ''' </summary>
    ''' <param name="BDados">BDados</param>
    ''' <param name="QtCentimetros">QtCentimetros</param>
    ''' <param name="TpMedidaTanque">TpMedidaTanque</param>
    ''' <returns>SqlDataReader</returns>
    ''' <remarks>
    ''' Problemas: Algum erro do ADO.NET, se conexão não estiver aberta ou se o comando falhar
    ''' </remarks>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                               Optional ByVal QtCentimetros As Decimal = 0,
                               Optional ByVal TpMedidaTanque As Byte = 0) As System.Data.Common.DbDataReader Implements IMedidaTanqueDAL._consultar
        Dim Sql As String
        Dim Cmd As SqlClient.SqlCommand
        Dim registro As SqlClient.SqlDataReader

        ' The key values are also passed to the SQL builder, so the text it returns can match the
        ' parameters that are bound below.
        Sql = MedidaTanqueDALSQL._consultarSQLSelect(QtCentimetros, TpMedidaTanque)
        Cmd = New SqlCommand(Sql, BDados.Conexao)

        With Cmd
            ' A parameter is bound only when its value is nonzero, so the SQL text must refer to
            ' exactly those parameters. With QtCentimetros 0 and TpMedidaTanque 2, only
            ' @TpMedidaTanque is added, and any reference to @QtCentimetros in the text would make
            ' SQL Server reject the command.
            If QtCentimetros <> 0 Then
                .Parameters.Add("@QtCentimetros", SqlDbType.Decimal)
                .Parameters("@QtCentimetros").Value = QtCentimetros
            End If

            If TpMedidaTanque <> 0 Then
                ' The Byte type code is sent as SqlDbType.Int, so every value from 0 to 255 fits.
                .Parameters.Add("@TpMedidaTanque", SqlDbType.Int)
                .Parameters("@TpMedidaTanque").Value = TpMedidaTanque
            End If
        End With

        Try
            ' The reader is returned still open and the caller owns it. It must be closed before
            ' another command runs on the same connection, unless the connection allows multiple
            ' active result sets.
            registro = Cmd.ExecuteReader
            Return registro
        Catch e As System.Data.SqlClient.SqlException
            ' The message is built by MergeSqlEParametro from the command and the server error, so
            ' callers catch a single exception type for every database failure in this class.
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, e), e)
        Catch e As Exception
            ' Anything other than a SqlException, such as an InvalidOperationException for a
            ' closed connection, propagates without being wrapped.
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Consulta objeto Tanque a partir de chave primaria.
    ''' </summary>
    ''' <param name="BDados">BDados</param>	
    ''' <param name='QtCentimetros'>QtCentimetros</param>
    ''' <param name='TpMedidaTanque'>TpMedidaTanque</param>
    ''' <returns>SqlDataReader</returns>
    ''' <remarks>
    ''' Problemas: Algum erro do ADO.NET, se conexão não estiver aberta ou se o comando falhar
    ''' </remarks>
    Private Function _obter(ByRef BDados As BancoDeDados,
                       ByRef QtCentimetros As Decimal,
                       ByRef TpMedidaTanque As Byte) As System.Data.Common.DbDataReader Implements IMedidaTanqueDAL._obter
        Dim Sql As String
        Dim Cmd As SqlClient.SqlCommand
        Dim registro As SqlClient.SqlDataReader

        ' Works like _consultar with SQL meant for a single key. The values are passed ByRef, but
        ' neither this method nor the parameters change them.
        Sql = MedidaTanqueDALSQL._obterSQLSelect(QtCentimetros, TpMedidaTanque)
        Cmd = New SqlCommand(Sql, BDados.Conexao)

        With Cmd
            ' The same nonzero rule as in _consultar applies, so a zero key part is never sent as
            ' a parameter.
            If QtCentimetros <> 0 Then
                .Parameters.Add("@QtCentimetros", SqlDbType.Decimal)
                .Parameters("@QtCentimetros").Value = QtCentimetros
            End If

            If TpMedidaTanque <> 0 Then
                .Parameters.Add("@TpMedidaTanque", SqlDbType.Int)
                .Parameters("@TpMedidaTanque").Value = TpMedidaTanque
            End If
        End With

        Try
            registro = Cmd.ExecuteReader
            Return registro
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Inclui objeto na conexão com o banco de dados, transformando-o em um registro em uma tabela.
    ''' </summary>
    ''' <param name="BDados">BDados</param>
    ''' <param name='MedidaTanqueBO'>MedidaTanqueBO</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Problemas: Algum erro do ADO.NET, se conexão não estiver aberta ou se o comando falhar
    ''' </remarks>
    Private Sub _incluir(ByRef BDados As BancoDeDados,
                    ByRef MedidaTanqueBO As MedidaTanqueBO) Implements IMedidaTanqueDAL._incluir

        ' The builder returns a command with all four parameters declared but no values, so each
        ' one must be assigned below before the command is executed.
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With MedidaTanqueBO

            ' IsDBNull is True only when the property holds DBNull.Value, which is the only case
            ' where the sync flag is sent as NULL.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            ' For a numeric property, comparing with Nothing compares with 0, so a centimetre
            ' value of 0 is stored as NULL rather than as 0.
            If .QtCentimetros <> Nothing Then
                cmd.Parameters("@Qt_Centimetros").Value = .QtCentimetros
            Else
                cmd.Parameters("@Qt_Centimetros").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtLitros) Then
                cmd.Parameters("@Qt_Litros").Value = .QtLitros
            Else
                cmd.Parameters("@Qt_Litros").Value = Convert.DBNull
            End If

            ' For the same reason, type code 0 is written as NULL.
            If .TpMedidaTanque <> Nothing Then
                cmd.Parameters("@Tp_MedidaTanque").Value = .TpMedidaTanque
            Else
                cmd.Parameters("@Tp_MedidaTanque").Value = Convert.DBNull
            End If

        End With

        Try
            ' The count of affected rows is ignored, so a statement that inserts nothing still
            ' returns normally.
            cmd.ExecuteNonQuery()
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' Atualiza objeto na conexão com o banco de dados, transformando-o em um registro em uma tabela.
    ''' </summary>
    ''' <param name="BDados">BDados</param>
    ''' <param name='MedidaTanqueBO'>MedidaTanqueBO</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Problemas: Algum erro do ADO.NET, se conexão não estiver aberta ou se o comando falhar
    ''' </remarks>
    Private Sub _alterar(ByRef BDados As BancoDeDados,
                        ByRef MedidaTanqueBO As MedidaTanqueBO) Implements IMedidaTanqueDAL._alterar

        ' Binds the same four parameters as _incluir. The SQL text decides which row the key
        ' values select and which columns the other values overwrite.
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With MedidaTanqueBO

            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            ' A key part equal to 0 becomes NULL here too, which affects which row the update
            ' matches.
            If .QtCentimetros <> Nothing Then
                cmd.Parameters("@Qt_Centimetros").Value = .QtCentimetros
            Else
                cmd.Parameters("@Qt_Centimetros").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtLitros) Then
                cmd.Parameters("@Qt_Litros").Value = .QtLitros
            Else
                cmd.Parameters("@Qt_Litros").Value = Convert.DBNull
            End If

            If .TpMedidaTanque <> Nothing Then
                cmd.Parameters("@Tp_MedidaTanque").Value = .TpMedidaTanque
            Else
                cmd.Parameters("@Tp_MedidaTanque").Value = Convert.DBNull
            End If

        End With
        Try
            cmd.ExecuteNonQuery()
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' Exclui objeto da conexão com o banco de dados(tabela).
    ''' </summary>
    ''' <param name="BDados">BDados</param>
    ''' <param name='QtCentimetros'>QtCentimetros</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Problemas: Algum erro do ADO.NET, se conexão não estiver aberta ou se o comando falhar
    ''' </remarks>
    Private Sub _excluir(ByRef BDados As BancoDeDados,
                        ByRef QtCentimetros As Decimal,
                        ByRef TpMedidaTanque As Byte) Implements IMedidaTanqueDAL._excluir

        ' The command comes back with both key parameters declared. The values passed to the
        ' builder are not written into it, so they are assigned just below.
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, QtCentimetros,
                        TpMedidaTanque)

        With cmd
            ' Unlike insert and update, the values are assigned unconditionally, so a 0 here is
            ' sent as 0, not NULL.
            .Parameters("@Qt_Centimetros").Value = QtCentimetros
            .Parameters("@Tp_MedidaTanque").Value = TpMedidaTanque
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' Verifica a existência de um objeto na conexão com o banco de dados, através de uma coleção de parâmetros.
    ''' </summary>
    ''' <param name="BDados">BDados</param>
    ''' <param name="QtCentimetros">QtCentimetros</param>	
    ''' <returns>
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    Private Function _existe(ByRef BDados As BancoDeDados,
                        ByRef QtCentimetros As Decimal,
                        ByRef TpMedidaTanque As Byte) As Boolean Implements IMedidaTanqueDAL._existe
        Dim intQuant As String
        Dim Sql As String
        Dim Cmd As SqlClient.SqlCommand

        ' Both key values go to the SQL builder. Only the type code is optional when binding the
        ' parameters below.
        Sql = MedidaTanqueDALSQL._existeSQLSelect(QtCentimetros, TpMedidaTanque)
        Cmd = New SqlCommand(Sql, BDados.Conexao)

        With Cmd
            ' _existeSQLSelect always filters on the depth, 0 cm included, so @QtCentimetros is
            ' always added. Comparing a Byte with Nothing is the same as comparing it with 0, so
            ' the TpMedidaTanque test below matches the zero test in _consultar.
            .Parameters.Add("@QtCentimetros", SqlDbType.Decimal)
            .Parameters("@QtCentimetros").Value = QtCentimetros

            If TpMedidaTanque <> Nothing Then
                .Parameters.Add("@TpMedidaTanque", SqlDbType.Int)
                .Parameters("@TpMedidaTanque").Value = TpMedidaTanque
            End If


        End With

        Try
            ' The first column of the first row is converted to String. When no row is returned,
            ' ExecuteScalar gives Nothing.
            intQuant = Cmd.ExecuteScalar
            ' VB treats a Nothing string as equal to String.Empty, so no row gives False, while
            ' any non-empty scalar, such as "1", gives True.
            If intQuant <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Obtem o ultimo identificador
    ''' </summary>
    ''' <param name="BDados">BDados</param>	
    ''' <returns>
    ''' </returns> 
    ''' <remarks>        
    ''' </remarks>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IMedidaTanqueDAL._consultarIdentificador
        Dim Sql As String
        Dim Cmd As SqlClient.SqlCommand
        Dim Identificador As Integer

        ' Takes no parameters. The result is whatever single value the builder's query produces.
        Sql = MedidaTanqueDALSQL._consultarSQLSelectIdentificador()
        Cmd = New SqlCommand(Sql, BDados.Conexao)
        Try
            ' An empty result (Nothing) is converted to 0 as it is stored in the Integer.
            Identificador = Cmd.ExecuteScalar
            Return Identificador
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, e), e)
        Catch e As Exception
            Throw e
        End Try

    End Function

#End Region

#Region "Métodos específicos PAF"

    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                       ByRef QtCentimetros As Decimal,
                       ByRef TpMedidaTanque As Byte) As Integer Implements IMedidaTanqueDAL._obterNoCheckSum
        Dim Sql As String
        Dim Cmd As System.Data.SqlClient.SqlCommand

        ' A zero key part is treated as absent, as in _consultar. Comparing with Nothing here is
        ' the same as comparing with 0 for both Decimal and Byte.
        Sql = MedidaTanqueDALSQL._obterNoCheckSumSQLSelect(QtCentimetros, TpMedidaTanque)
        Cmd = New System.Data.SqlClient.SqlCommand(Sql, BDados.Conexao)

        With Cmd
            If QtCentimetros <> Nothing Then
                .Parameters.Add("@QtCentimetros", SqlDbType.Decimal)
                .Parameters("@QtCentimetros").Value = QtCentimetros
            End If

            If TpMedidaTanque <> Nothing Then
                .Parameters.Add("@TpMedidaTanque", SqlDbType.Int)
                .Parameters("@TpMedidaTanque").Value = TpMedidaTanque
            End If
        End With

        Try
            ' The return type is Integer, so returning Nothing gives the caller 0 when the stored
            ' checksum is NULL.
            If IsDBNull(Cmd.ExecuteScalar) Then
                Return Nothing
            Else
                Return Cmd.ExecuteScalar
            End If
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Function

    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef MedidaTanqueBO As MedidaTanqueBO) Implements IMedidaTanqueDAL._atualizarCheckSumDeRegistroPAF

        ' The command has both key parameters declared, and the checksum computation itself is
        ' inside the SQL text.
        Dim Cmd As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With MedidaTanqueBO
            ' Zero key parts become NULL here, as in _incluir, so this matches the row as it was
            ' written by insert or update.
            If .QtCentimetros <> Nothing Then
                Cmd.Parameters("@Qt_Centimetros").Value = .QtCentimetros
            Else
                Cmd.Parameters("@Qt_Centimetros").Value = Convert.DBNull
            End If

            If .TpMedidaTanque <> Nothing Then
                Cmd.Parameters("@Tp_MedidaTanque").Value = .TpMedidaTanque
            Else
                Cmd.Parameters("@Tp_MedidaTanque").Value = Convert.DBNull
            End If

        End With

        Try
            Cmd.ExecuteNonQuery()
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Sub

    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IMedidaTanqueDAL._atualizarCheckSumDeTabelaPAF

        ' Recomputes the table-wide checksum. There is no parameter, so the command's effect
        ' depends only on the SQL text.
        Dim Cmd As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            Cmd.ExecuteNonQuery()
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Sub

    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IMedidaTanqueDAL._validarCheckSumDeTabelaPAF

        Dim SQL As String
        Dim Cmd As SqlClient.SqlCommand
        Dim Resultado As Boolean = False

        SQL = MedidaTanqueDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Cmd = New SqlCommand(SQL, BDados.Conexao)

        Try
            ' The result is True only when the query returns exactly 0. Any other value leaves
            ' Resultado False.
            If Cmd.ExecuteScalar = 0 Then
                Resultado = True
            End If

            Return Resultado
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, e), e)
        Catch e As Exception
            Throw e
        End Try

    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef MedidaTanqueBO As MedidaTanqueBO) _
    As Boolean Implements IMedidaTanqueDAL._validarCheckSumDeRegistroPAF

        Dim SQL As String
        Dim Cmd As SqlClient.SqlCommand
        Dim Resultado As Boolean

        SQL = MedidaTanqueDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Cmd = New SqlCommand(SQL, BDados.Conexao)

        ' Here the parameters are declared inline instead of by a builder, with the same types,
        ' sizes and source columns as in _obterComandoCheckSumDeRegistroPAF.
        Cmd.Parameters.Add("@Qt_Centimetros", SqlDbType.Decimal, 15, "Qt_Centimetros")
        Cmd.Parameters.Add("@Tp_MedidaTanque", SqlDbType.Int, 10, "Tp_MedidaTanque")

        With MedidaTanqueBO
            ' Zero key parts become NULL, the same mapping used when the row and its checksum were
            ' written.
            If .QtCentimetros <> Nothing Then
                Cmd.Parameters("@Qt_Centimetros").Value = .QtCentimetros
            Else
                Cmd.Parameters("@Qt_Centimetros").Value = Convert.DBNull
            End If

            If .TpMedidaTanque <> Nothing Then
                Cmd.Parameters("@Tp_MedidaTanque").Value = .TpMedidaTanque
            Else
                Cmd.Parameters("@Tp_MedidaTanque").Value = Convert.DBNull
            End If

        End With

        Try
            ' A result of 0 is read as a valid row checksum. Any other value returns False.
            If Cmd.ExecuteScalar = 0 Then
                Resultado = True
            End If

            Return Resultado
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, e), e)
        Catch e As Exception
            Throw e
        End Try

    End Function

#End Region

#Region "Metodos privados de SQL"

#Region "Metodos DAL base"

    ''' <summary>
    ''' Declares the parameters with their types and source column names only. The write methods
    ''' assign the values, so the names here must match the names they look up and the names in
    ''' _consultarSQLInsert.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) _
                            As System.Data.Common.DbCommand

        Dim SQL As String
        Dim Cmd As SqlClient.SqlCommand

        SQL = MedidaTanqueDALSQL._consultarSQLInsert
        Cmd = New SqlCommand(SQL, conexao)

        ' The third argument is the size, which does not limit fixed-size types like Bit, Int or
        ' Decimal. The fourth argument maps the parameter to a source column for DataAdapter use.
        Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Cmd.Parameters.Add("@Qt_Centimetros", SqlDbType.Decimal, 15, "Qt_Centimetros")
        Cmd.Parameters.Add("@Qt_Litros", SqlDbType.Decimal, 15, "Qt_Litros")
        Cmd.Parameters.Add("@Tp_MedidaTanque", SqlDbType.Int, 10, "Tp_MedidaTanque")

        Return Cmd
    End Function

    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) _
                            As System.Data.Common.DbCommand

        Dim SQL As String
        Dim Cmd As SqlClient.SqlCommand

        ' Declares the same parameter set as the insert builder, so _alterar and _incluir can fill
        ' them with identical code.
        SQL = MedidaTanqueDALSQL._consultarSQLUpdate
        Cmd = New SqlCommand(SQL, conexao)

        Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Cmd.Parameters.Add("@Qt_Centimetros", SqlDbType.Decimal, 15, "Qt_Centimetros")
        Cmd.Parameters.Add("@Qt_Litros", SqlDbType.Decimal, 15, "Qt_Litros")
        Cmd.Parameters.Add("@Tp_MedidaTanque", SqlDbType.Int, 10, "Tp_MedidaTanque")

        Return Cmd
    End Function

    ''' <summary>
    ''' The key values are accepted but not used. The caller assigns them after the command is
    ''' returned.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection,
                                                  ByRef QtCentimetros As Decimal,
                                                  ByRef TpMedidaTanque As Byte) As System.Data.Common.DbCommand

        Dim SQL As String
        Dim Cmd As SqlClient.SqlCommand

        SQL = MedidaTanqueDALSQL._consultarSQLDelete
        Cmd = New SqlCommand(SQL, conexao)

        Cmd.Parameters.Add("@Qt_Centimetros", SqlDbType.Decimal, 15, "Qt_Centimetros")
        Cmd.Parameters.Add("@Tp_MedidaTanque", SqlDbType.Int, 10, "Tp_MedidaTanque")


        Return Cmd
    End Function

#End Region

#Region "Métodos específicos PAF"

    ''' <summary>
    ''' Builds the row checksum update command. _validarCheckSumDeRegistroPAF declares the same two
    ''' key parameters itself.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) _
        As System.Data.Common.DbCommand

        Dim SQL As String
        Dim Cmd As SqlClient.SqlCommand

        SQL = MedidaTanqueDALSQL._selectUpDateCheckSumDeRegistroPAFSQL

        Cmd = New SqlCommand(SQL, conexao)

        Cmd.Parameters.Add("@Qt_Centimetros", SqlDbType.Decimal, 15, "Qt_Centimetros")
        Cmd.Parameters.Add("@Tp_MedidaTanque", SqlDbType.Int, 10, "Tp_MedidaTanque")

        Return Cmd
    End Function
    ''' <summary>
    ''' Returns a command with no parameters, ready to execute as soon as it is returned.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) _
        As System.Data.Common.DbCommand

        Dim SQL As String
        Dim Cmd As SqlClient.SqlCommand

        SQL = MedidaTanqueDALSQL._selectUpDateCheckSumDeTabelaPAFSQL

        Cmd = New SqlCommand(SQL, conexao)

        Return Cmd
    End Function

#End Region

#End Region

End Class
