' Reads CheckSumTabela records from the database and maps each reader row to a CheckSumTabelaBO
' bound to the same BDados. The public Consultar and Obter open BDados themselves, check the
' "Consultar" permission, get a reader from the data layer built by FabricaDeDados, and close the
' connection and reader in Finally. The Friend _consultar and _obter do the same mapping but never
' open or close BDados, so the caller must already hold it open. A null Nm_Tabela becomes
' String.Empty and a null No_CheckSum becomes Nothing.
Imports BriviLio.Valor.DAL
Imports BriviLio.Valor.Comum

Imports System.Data.SqlClient

Partial Public Class CheckSumTabelaBP

#Region "CRUD"
    ''' <summary>
    ''' Returns every row the data layer yields for NmTabela; the default empty string is passed on
    ''' unchanged, so the data layer decides how it filters. No rows gives an empty list, never
    ''' Nothing.
    ''' </summary>
    Public Function Consultar(Optional NmTabela As String = "") As List(Of CheckSumTabelaBO)

        Dim _CheckSumTabelaDAL As ICheckSumTabelaDAL = FabricaDeDados.FabricarCheckSumTabelaDAL
        Dim drCheckSumTabela As Data.Common.DbDataReader = Nothing
        Dim CheckSumTabelaBO As New List(Of CheckSumTabelaBO)

        Try
            ' The connection must be open before the permission check, because _acessoPermitido
            ' loads the user through BDados.
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader is read forward once, and each row becomes a new object that shares this
            ' instance's BDados.
            drCheckSumTabela = _CheckSumTabelaDAL._consultar(BDados, NmTabela)
            While drCheckSumTabela.Read
                Dim CheckSumTabela As New CheckSumTabelaBO(BDados)
                With CheckSumTabela
                    ' The DBNull test is needed because assigning DBNull.Value directly to the
                    ' property would fail the conversion.
                    If Not drCheckSumTabela("Nm_Tabela") Is DBNull.Value Then .NmTabela = drCheckSumTabela("Nm_Tabela") Else .NmTabela = String.Empty
                    If Not drCheckSumTabela("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drCheckSumTabela("No_CheckSum") Else .NoCheckSum = Nothing
                    If Not drCheckSumTabela("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drCheckSumTabela("No_CheckSum") Else .NoCheckSum = Nothing
                End With
                CheckSumTabelaBO.Add(CheckSumTabela)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Finally runs on success and on failure, so the connection is released even when the
            ' permission check throws.
            BDados.FecharConexao()
            If drCheckSumTabela IsNot Nothing Then
                drCheckSumTabela.Close()
            End If
        End Try

        Return CheckSumTabelaBO

    End Function

    ''' <summary>
    ''' Returns the record for NmTabela, or Nothing when the reader has no row; if more than one row
    ''' comes back, only the first is used.
    ''' </summary>
    Public Function Obter(ByRef NmTabela As String) As CheckSumTabelaBO

        ' An empty name is rejected before any connection is opened.
        If NmTabela = String.Empty Then
            Throw New Exception("Erro na consulta da CheckSumTabela, não foi informado o código para pesquisa")
        End If

        Dim _CheckSumTabelaDAL As ICheckSumTabelaDAL = FabricaDeDados.FabricarCheckSumTabelaDAL
        Dim drCheckSumTabela As Data.Common.DbDataReader
        Dim CheckSumTabela As CheckSumTabelaBO = Nothing

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drCheckSumTabela = _CheckSumTabelaDAL._obter(BDados, NmTabela)

            ' Read returning False leaves CheckSumTabela as Nothing, which is what the caller
            ' receives.
            If drCheckSumTabela.Read Then
                CheckSumTabela = New CheckSumTabelaBO(BDados)
                With CheckSumTabela
                    If Not drCheckSumTabela("Nm_Tabela") Is DBNull.Value Then .NmTabela = drCheckSumTabela("Nm_Tabela") Else .NmTabela = String.Empty
                    If Not drCheckSumTabela("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drCheckSumTabela("No_CheckSum") Else .NoCheckSum = Nothing
                    If Not drCheckSumTabela("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drCheckSumTabela("No_CheckSum") Else .NoCheckSum = Nothing
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If drCheckSumTabela IsNot Nothing Then
                drCheckSumTabela.Close()
            End If
        End Try

        Return CheckSumTabela

    End Function
#End Region

    ''' <summary>
    ''' Same result as Consultar but leaves connection state to the caller: it neither opens nor
    ''' closes BDados and only closes its own reader, so call it only while BDados is already open.
    ''' </summary>
    Friend Function _consultar(Optional NmTabela As String = "") As List(Of CheckSumTabelaBO)

        Dim _CheckSumTabelaDAL As ICheckSumTabelaDAL = FabricaDeDados.FabricarCheckSumTabelaDAL
        Dim drCheckSumTabela As Data.Common.DbDataReader = Nothing
        Dim CheckSumTabelaBO As New List(Of CheckSumTabelaBO)

        Try

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drCheckSumTabela = _CheckSumTabelaDAL._consultar(BDados, NmTabela)
            While drCheckSumTabela.Read
                Dim CheckSumTabela As New CheckSumTabelaBO(BDados)
                With CheckSumTabela
                    If Not drCheckSumTabela("Nm_Tabela") Is DBNull.Value Then .NmTabela = drCheckSumTabela("Nm_Tabela") Else .NmTabela = String.Empty
                    If Not drCheckSumTabela("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drCheckSumTabela("No_CheckSum") Else .NoCheckSum = Nothing
                    If Not drCheckSumTabela("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drCheckSumTabela("No_CheckSum") Else .NoCheckSum = Nothing
                End With
                CheckSumTabelaBO.Add(CheckSumTabela)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Closing the reader here frees the caller's still-open connection for its next
            ' command.
            If drCheckSumTabela IsNot Nothing Then
                drCheckSumTabela.Close()
            End If
        End Try

        Return CheckSumTabelaBO

    End Function

    ''' <summary>
    ''' Friend twin of Obter with the same empty-name rule and Nothing-when-missing result, run on a
    ''' BDados the caller has already opened.
    ''' </summary>
    Friend Function _obter(ByRef NmTabela As String) As CheckSumTabelaBO

        If NmTabela = String.Empty Then
            Throw New Exception("Erro na consulta da CheckSumTabela, não foi informado o código para pesquisa")
        End If

        Dim _CheckSumTabelaDAL As ICheckSumTabelaDAL = FabricaDeDados.FabricarCheckSumTabelaDAL
        Dim drCheckSumTabela As Data.Common.DbDataReader
        Dim CheckSumTabela As CheckSumTabelaBO = Nothing

        Try

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drCheckSumTabela = _CheckSumTabelaDAL._obter(BDados, NmTabela)

            If drCheckSumTabela.Read Then
                CheckSumTabela = New CheckSumTabelaBO(BDados)
                With CheckSumTabela
                    If Not drCheckSumTabela("Nm_Tabela") Is DBNull.Value Then .NmTabela = drCheckSumTabela("Nm_Tabela") Else .NmTabela = String.Empty
                    If Not drCheckSumTabela("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drCheckSumTabela("No_CheckSum") Else .NoCheckSum = Nothing
                    If Not drCheckSumTabela("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drCheckSumTabela("No_CheckSum") Else .NoCheckSum = Nothing
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If drCheckSumTabela IsNot Nothing Then
                drCheckSumTabela.Close()
            End If
        End Try

        Return CheckSumTabela

    End Function

End Class
