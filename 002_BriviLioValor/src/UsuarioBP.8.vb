' Business-layer user operations that each open the BDados connection, call a user data-access
' object obtained from FabricaDeDados, and close the connection in Finally, even when an exception
' is rethrown. One method turns the first row for a user and caixa into a comma-joined text of
' employee and user codes and names. Another checks whether the user may alter the caixa. The last
' two store per-user environment variables as a single "key=value;key=value" string: saving builds
' that string from a dictionary and reading parses it back into one.
Imports System.Transactions
Imports DFe.Classes.Flags
Imports BriviLio.ValorCTe
Imports BriviLio.Valor.Comum

Partial Public Class UsuarioBP

    Public Delegate Sub AndamentoUsuarioEventHandler(DsAndamento As String)

    Public Function ObterNomeEUsuarioAtravesDoCaixa(CdPessoaUsuaria As Integer, CdCaixa As Integer) As String
        Dim DAO As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL

        Dim Leitor As Data.Common.DbDataReader = Nothing
        Dim SNomeEUsuario As String = Nothing
        Try
            Me.BDados.AbrirConexao()

            ' The permission check runs after the connection opens, so a refusal still passes
            ' through Finally and closes it.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Leitor = DAO._obterNomeEUsuarioAtravesDoCaixa(Me.BDados, CdPessoaUsuaria, CdCaixa)
            ' Only the first row is used; with no row the method returns Nothing.
            If Leitor.Read Then
                With New UsuarioBO(Me.BDados)
                    ' Non-null fields are appended in order with commas, e.g. codes 7 and 12 give
                    ' "7,name,12,login". A null Cd_Funcionario leaves the text starting with a
                    ' comma, because appending to Nothing treats it as empty.
                    If Leitor.Item("Cd_Funcionario") IsNot DBNull.Value Then
                        SNomeEUsuario = Leitor.Item("Cd_Funcionario").ToString
                    End If
                    If Not Leitor.Item("Nm_Funcionario") Is DBNull.Value Then
                        SNomeEUsuario += "," + Leitor.Item("Nm_Funcionario")
                    End If
                    If Leitor.Item("Cd_Usuario") IsNot DBNull.Value Then
                        SNomeEUsuario += "," + Leitor.Item("Cd_Usuario").ToString
                    End If
                    If Not Leitor.Item("Nm_Usuario") Is DBNull.Value Then
                        SNomeEUsuario += "," + Leitor.Item("Nm_Usuario")
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Leitor IsNot Nothing Then Leitor.Close()
        End Try

        Return SNomeEUsuario
    End Function

    Public Function VerificarSeUsuarioTemPermisaoDeAlterarCaixa(ByRef CdPessoaUsuaria As Integer, CdFuncionario As Integer) As Boolean
        Dim DAO As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL
        Try
            Me.BDados.AbrirConexao()

            ' The DAL result is returned as is, and Finally closes the connection before the
            ' caller receives it.
            Return DAO._verificarSeUsuarioTemPermisaoDeAlterarCaixa(Me.BDados, CdPessoaUsuaria, CdFuncionario)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    Public Function ObterVariavelDeAmbienteDoUsuario(ByRef CdPessoaUsuaria As Integer, CdUsuario As Integer) As Dictionary(Of String, Integer)
        Dim DAO As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL
        Dim DadosDictionary As New Dictionary(Of String, Integer)

        Try
            Me.BDados.AbrirConexao()

            Dim SDados As String = DAO._obterVariavelDeAmbienteDoUsuario(Me.BDados, CdPessoaUsuaria, CdUsuario)
            ' An empty or Nothing string yields an empty dictionary. Otherwise "A=1;B=2" parses to
            ' A→1 and B→2.
            If Not String.IsNullOrEmpty(SDados) Then
                Dim ADadosSplit As String() = SDados.Split(";"c)

                For i As Integer = 0 To ADadosSplit.Count - 1
                    Dim DadosVariavel As String() = ADadosSplit(i).Split("="c)

                    ' An entry with no "=" or a non-numeric value throws here, and so does a
                    ' repeated key, because Add rejects duplicates.
                    DadosDictionary.Add(DadosVariavel(0), CInt(DadosVariavel(1)))
                Next
            End If

            Return DadosDictionary

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    Public Sub SalvarVariavelDeAmbienteDoUsuario(ByRef CdPessoaUsuaria As Integer, CdUsuario As Integer, VariavelDeAmbienteDictionary As Dictionary(Of String, Integer))
        Dim DAO As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL
        Dim SDados As String = String.Empty

        Try

            For Each Dado As KeyValuePair(Of String, Integer) In VariavelDeAmbienteDictionary
                ' Only the first pair has no leading separator, so {A:1, B:2} becomes "A=1;B=2".
                ' An empty dictionary saves an empty string.
                If SDados = String.Empty Then
                    SDados += Dado.Key.ToString + "=" + Dado.Value.ToString
                Else
                    SDados += ";" + Dado.Key.ToString + "=" + Dado.Value.ToString
                End If
            Next

            ' The connection opens only after the string is fully built.
            Me.BDados.AbrirConexao()

            DAO._salvarVariavelDeAmbienteDoUsuario(Me.BDados, CdPessoaUsuaria, CdUsuario, SDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

End Class
