' Loads, validates and persists a gift record through a data-access object obtained from
' FabricaDeDados for each call. _consultar copies the first returned row into the properties and
' clears the change flag afterwards. _salvar inserts or updates according to NoEdicaoObjeto,
' falling back to an existence check on the key. A new record with CdBrinde 0 receives an
' identifier from the data layer before validation. Updates pass _validar's checksum test and are
' written only if the stored row differs in a compared field.
Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class BrindeBO

#Region "_CONSTRUTOR"

    ''' <summary>
    ''' Only code in this assembly can create instances; the handle is later shared with clones.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "_COMANDOS"

    Friend Sub _consultar()

        ' The record is keyed by gift code together with the user code, so both must be non-zero.
        If Me.CdBrinde = 0 OrElse Me.CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da Brinde, não foi informado o código para pesquisa")

        Dim Dal As IBrindeDAL = FabricaDeDados.FabricarBrindeDAL
        Dim Dr As Common.DbDataReader = Nothing

        Try
            ' Only the two key values come from this object; the remaining arguments are fixed
            ' values.
            Dr = Dal._consultar(Me.BDados, Me.CdBrinde, Me.CdPessoaUsuaria, "", -1)

            ' Only the first row is used; with no row, the properties keep their previous values.
            If Dr.Read Then

                ' DBNull maps to 0, False or an empty string, so nulls and zeros load the same
                ' way.
                If Not Dr("Cd_Brinde") Is DBNull.Value Then
                    CdBrinde = CInt(Dr("Cd_Brinde"))
                Else
                    CdBrinde = 0
                End If

                If Not Dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                    CdPessoaUsuaria = CInt(Dr("Cd_PessoaUsuaria"))
                Else
                    CdPessoaUsuaria = 0
                End If

                If Not Dr("Ic_DisponivelParaResgateDePontosFidelidade") Is DBNull.Value Then
                    IcDisponivelParaResgateDePontosFidelidade = CBool(Dr("Ic_DisponivelParaResgateDePontosFidelidade"))
                Else
                    IcDisponivelParaResgateDePontosFidelidade = False
                End If

                If Not Dr("Ic_Sincronizado") Is DBNull.Value Then
                    IcSincronizado = CBool(Dr("Ic_Sincronizado"))
                Else
                    IcSincronizado = False
                End If

                If Not Dr("Nm_Brinde") Is DBNull.Value Then
                    NmBrinde = CStr(Dr("Nm_Brinde"))
                Else
                    NmBrinde = String.Empty
                End If

                If Not Dr("Qt_Ponto") Is DBNull.Value Then
                    QtPonto = CDec(Dr("Qt_Ponto"))
                Else
                    QtPonto = 0
                End If

                ' Kept so that _validar can detect a save made by another instance since this
                ' load.
                If Not Dr("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CInt(Dr("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' Clears the flag raised by the setters during loading, so a freshly loaded object
            ' reports no edits, also when no row was found.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the reader never stays open.
            If Not Dr Is Nothing Then Dr.Close()
        End Try

    End Sub

    Friend Sub _salvar()

        Try

            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then

                _incluir()

            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then

                _alterar()

            Else

                ' Used when the edit kind is neither Incluir nor Alterar; here _validar skips the
                ' checksum test, which needs NoEdicaoObjeto to be Alterar.
                Dim Dal As IBrindeDAL = FabricaDeDados.FabricarBrindeDAL
                If Dal._existe(Me.BDados, Me.CdBrinde, Me.CdPessoaUsuaria) Then
                    _alterar()
                Else
                    _incluir()
                End If

            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Friend Function _incluir() As Integer

        Try

            Dim Dal As IBrindeDAL = FabricaDeDados.FabricarBrindeDAL

            ' With no code given, the data layer supplies one, so the CdBrinde required check
            ' passes; for example, CdBrinde 0 becomes the value _consultarIdentificador returns,
            ' and that value is inserted. Assigning it also raises the change flag.
            If Me.CdBrinde = 0 Then Me.CdBrinde = _consultarIdentificadorBrinde(Dal)

            ' A failed check throws before Dal._incluir, so nothing is written.
            _validar()

            Dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Function _alterar() As Object

        Try

            ' Validation comes before the comparison, so a stale checksum is refused even when the
            ' fields match the stored row.
            _validar()

            Dim Dal As IBrindeDAL = FabricaDeDados.FabricarBrindeDAL

            'Se o registro foi alterado retorna true, caso contrário retorna false
            If _registroFoiAlterado() Then

                ' Reached only when the stored row differs in a compared field; otherwise no
                ' update is sent.
                Dal._alterar(Me.BDados, Me)

            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Sub _excluir()

        Try

            Dim Dal As IBrindeDAL = FabricaDeDados.FabricarBrindeDAL
            ' Deletes by the two key parts with no validation or checksum test.
            Dal._excluir(Me.BDados, Me.CdBrinde, Me.CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Friend Function _registroFoiAlterado() As Boolean

        ' The clone is filled with this object's values and then overwritten by its own _consultar
        ' with the stored row; when no row matches, it keeps the copied values, compares equal,
        ' and no update follows.
        Dim BrindeBOAux As BrindeBO = _clonarObjeto()

        'Consulta o registro que está no banco e joga para variável axuliar para comparação
        BrindeBOAux._consultar()

        'Compara os objetos
        Return Not _objetoEIgual(BrindeBOAux)

    End Function

    Friend Function _clonarObjeto() As BrindeBO

        '-------------------------------------------------
        'Cria uma variável auxiliar com os valores da tela
        '-------------------------------------------------

        Dim BrindeBOAux As BrindeBO = New BrindeBO(Me.BDados)
        With BrindeBOAux
            ' All six compared fields are copied; NoCheckSum is not, since the clone reloads it.
            .CdBrinde = Me.CdBrinde
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcDisponivelParaResgateDePontosFidelidade = Me.IcDisponivelParaResgateDePontosFidelidade
            .IcSincronizado = Me.IcSincronizado
            .NmBrinde = Me.NmBrinde
            .QtPonto = Me.QtPonto
        End With

        Return BrindeBOAux

    End Function

    ''' <summary>
    ''' Stops at the first differing field; NoCheckSum is not compared, so only the six data fields
    ''' decide.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal BrindeBO As BrindeBO) As Boolean

        'Compara os atributos deste objeto com o objeto passado por parâmetro
        With BrindeBO
            If .CdBrinde <> Me.CdBrinde Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .IcDisponivelParaResgateDePontosFidelidade <> Me.IcDisponivelParaResgateDePontosFidelidade Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NmBrinde <> Me.NmBrinde Then Return False
            If .QtPonto <> Me.QtPonto Then Return False
        End With

        Return True

    End Function

    Private Function _consultarIdentificadorBrinde(ByRef dal As IBrindeDAL) As Integer

        ' Delegates identifier generation to the data layer, using this object's handle.
        Return dal._consultarIdentificador(Me.BDados)

    End Function

    Private Sub _validar()

        Dim Dal As IBrindeDAL = FabricaDeDados.FabricarBrindeDAL

        Dim erros As New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = False

        'Retorna para a função anterior sem fazer as validações
        If IcSincronizando Then Exit Sub

        ' Example: loaded with NoCheckSum 3 while the database now holds 4 after another save; 3
        ' differs from 4, so the update is refused.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            'Define no número de edição o valor do checksum no banco de dados
            Dim noChecksumBanco As Integer = Dal._obterNoCheckSum(Me.BDados, Me.CdBrinde, Me.CdPessoaUsuaria)

            'Verifica se em alguma instância este registro foi modificado
            If Me.NoCheckSum <> noChecksumBanco Then
                erros.Add(New ExceptionValidacaoVO("CdBrinde", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If

        ' Checks accumulate into one list, so a single exception reports every problem.
        If Me.CdPessoaUsuaria = 0 Then
            erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria"))
            erro = True
        End If

        If Me.CdBrinde = 0 Then
            erros.Add(New ExceptionValidacaoVO("CdBrinde", "Obrigatório"))
            erro = True
        End If

        ' An unset name is Nothing, which VB also treats as equal to String.Empty, so it fails
        ' this check too.
        If Me.NmBrinde = String.Empty Then
            erros.Add(New ExceptionValidacaoVO("NmBrinde", "Obrigatório"))
            erro = True
        End If

        If erro Then
            ' The exception carries the collected field errors, and the caller's write is not
            ' reached.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Brinde {0}", Me.CdBrinde.ToString), Nothing, erros)
        End If

    End Sub

#End Region

End Class
