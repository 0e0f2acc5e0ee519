' Loads, validates and persists a pump record through a data-access object that FabricaDeDados
' supplies for each operation. _consultar fills the properties from the first row the query
' returns and then clears the change flag. _salvar picks insert or update from NoEdicaoObjeto, or
' asks the data layer whether the key exists when neither is set. Updates first pass _validar,
' whose checksum test rejects a stale copy, and are sent only when a fresh copy read from the
' database differs in one of the compared fields.
Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class BombaBO

#Region "_CONSTRUTOR"

    ''' <summary>
    ''' Friend, so instances are created only inside this assembly; the handle is later shared with
    ''' any clone made from this object.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "_COMANDOS"

    Friend Sub _consultar()

        ' Both key parts are required, since the record is looked up by pump code together with
        ' the user code.
        If Me.CdBomba = 0 OrElse Me.CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da Bomba, não foi informado o código para pesquisa")

        Dim Dal As IBombaDAL = FabricaDeDados.FabricarBombaDAL
        Dim Dr As Common.DbDataReader = Nothing

        Try
            ' Only the two key values come from this object; the remaining arguments are fixed
            ' values.
            Dr = Dal._consultar(Me.BDados, Me.CdBomba, Me.CdPessoaUsuaria, 0, "", "")

            ' Only the first row is read; if none is returned, the properties keep the values they
            ' already had, including the keys.
            If Dr.Read Then

                ' A DBNull column becomes 0, an empty string or False, so a stored null and a
                ' stored zero load alike.
                If Not Dr("Cd_Bomba") Is DBNull.Value Then
                    CdBomba = CInt(Dr("Cd_Bomba"))
                Else
                    CdBomba = 0
                End If

                If Not Dr("Cd_ModeloBomba") Is DBNull.Value Then
                    CdModeloBomba = CInt(Dr("Cd_ModeloBomba"))
                Else
                    CdModeloBomba = 0
                End If

                If Not Dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                    CdPessoaUsuaria = CInt(Dr("Cd_PessoaUsuaria"))
                Else
                    CdPessoaUsuaria = 0
                End If

                If Not Dr("Ds_SerieBomba") Is DBNull.Value Then
                    DsSerieBomba = CStr(Dr("Ds_SerieBomba"))
                Else
                    DsSerieBomba = String.Empty
                End If

                If Not Dr("Ic_Sincronizado") Is DBNull.Value Then
                    IcSincronizado = CBool(Dr("Ic_Sincronizado"))
                Else
                    IcSincronizado = False
                End If

                If Not Dr("No_ChecksumPAF") Is DBNull.Value Then
                    NoChecksumPAF = CInt(Dr("No_ChecksumPAF"))
                Else
                    NoChecksumPAF = 0
                End If

                If Not Dr("Ds_ModeloBomba") Is DBNull.Value Then
                    DsModeloBomba = CStr(Dr("Ds_ModeloBomba"))
                Else
                    DsModeloBomba = String.Empty
                End If

                ' The stored checksum is kept so that _validar can later tell whether another save
                ' changed the record in the meantime.
                If Not Dr("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CInt(Dr("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' The setters above raised the change flag while loading; clearing it here makes a
            ' freshly loaded object count as unchanged. This also runs when no row was found.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether the read succeeded or threw.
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

                ' Reached when the edit kind is neither Incluir nor Alterar, so the key's
                ' existence decides; on this path _validar skips the checksum test, which runs
                ' only when NoEdicaoObjeto is Alterar.
                Dim Dal As IBombaDAL = FabricaDeDados.FabricarBombaDAL
                If Dal._existe(Me.BDados, Me.CdBomba, Me.CdPessoaUsuaria) Then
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

            Dim Dal As IBombaDAL = FabricaDeDados.FabricarBombaDAL

            ' Validation runs before the insert, so a missing required field throws and nothing is
            ' written.
            _validar()

            Dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Function _alterar() As Object

        Try

            ' Validation, including the checksum test, comes before the comparison with the
            ' database, so a stale copy is refused even when its fields equal the stored ones.
            _validar()

            Dim Dal As IBombaDAL = FabricaDeDados.FabricarBombaDAL

            'Se o registro foi alterado retorna true, caso contrário retorna false
            If _registroFoiAlterado() Then

                ' When every compared field matches the stored row, no update is sent even though
                ' validation passed.
                Dal._alterar(Me.BDados, Me)

            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Sub _excluir()

        Try

            Dim Dal As IBombaDAL = FabricaDeDados.FabricarBombaDAL
            ' Deletes by the two key parts without validating or checking the checksum.
            Dal._excluir(Me.BDados, Me.CdBomba, Me.CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Friend Function _registroFoiAlterado() As Boolean

        ' The clone starts with this object's keys and values, and its _consultar then overwrites
        ' them with the stored row. If no row matches, the clone keeps the copied values, compares
        ' equal, and no update is sent.
        Dim BombaBOAux As BombaBO = _clonarObjeto()

        'Consulta o registro que está no banco e joga para variável axuliar para comparação
        BombaBOAux._consultar()

        'Compara os objetos
        Return Not _objetoEIgual(BombaBOAux)

    End Function

    Friend Function _clonarObjeto() As BombaBO

        '-------------------------------------------------
        'Cria uma variável auxiliar com os valores da tela
        '-------------------------------------------------

        Dim BombaBOAux As BombaBO = New BombaBO(Me.BDados)
        With BombaBOAux
            ' Only the six fields compared in _objetoEIgual are copied; the clone reloads the rest
            ' from the database anyway.
            .CdBomba = Me.CdBomba
            .CdModeloBomba = Me.CdModeloBomba
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsSerieBomba = Me.DsSerieBomba
            .IcSincronizado = Me.IcSincronizado
            .NoChecksumPAF = Me.NoChecksumPAF
        End With

        Return BombaBOAux

    End Function

    ''' <summary>
    ''' Returns False at the first differing field. DsModeloBomba and NoCheckSum are not compared,
    ''' so a change limited to them does not count as a change.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal BombaBO As BombaBO) As Boolean

        'Compara os atributos deste objeto com o objeto passado por parâmetro
        With BombaBO
            If .CdBomba <> Me.CdBomba Then Return False
            If .CdModeloBomba <> Me.CdModeloBomba Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .DsSerieBomba <> Me.DsSerieBomba Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NoChecksumPAF <> Me.NoChecksumPAF Then Return False
        End With

        Return True

    End Function

    Private Function _consultarIdentificadorBomba(ByRef dal As IBombaDAL) As Integer

        ' Asks the data layer for an identifier using this object's database handle.
        Return dal._consultarIdentificador(Me.BDados)

    End Function

    Private Sub _validar()

        Dim Dal As IBombaDAL = FabricaDeDados.FabricarBombaDAL

        Dim erros As New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = False

        'Retorna para a função anterior sem fazer as validações
        If IcSincronizando Then Exit Sub

        ' Example: the object was loaded with NoCheckSum 5 and another save moved the stored value
        ' to 6; 5 differs from 6, so the update is refused.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            'Define no número de edição o valor do checksum no banco de dados
            Dim noChecksumBanco As Integer = Dal._obterNoCheckSum(Me.BDados, Me.CdBomba, Me.CdPessoaUsuaria)

            'Verifica se em alguma instância este registro foi modificado
            If Me.NoCheckSum <> noChecksumBanco Then
                erros.Add(New ExceptionValidacaoVO("CdBomba", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If

        ' Each failed check is collected instead of thrown at once, so the caller gets every
        ' missing field in one exception.
        If Me.CdPessoaUsuaria = 0 Then
            erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            erro = True
        End If

        If Me.CdBomba = 0 Then
            erros.Add(New ExceptionValidacaoVO("CdBomba", "Obrigatório"))
            erro = True
        End If

        If Me.CdModeloBomba = 0 Then
            erros.Add(New ExceptionValidacaoVO("CdModeloBomba", "Obrigatório"))
            erro = True
        End If

        If Me.DsSerieBomba = String.Empty Then
            erros.Add(New ExceptionValidacaoVO("DsSerieBomba", "Obrigatório"))
            erro = True
        End If

        If erro Then
            ' The exception carries the list of field errors; when it is thrown, nothing reaches
            ' the database.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Bomba {0}", Me.CdBomba.ToString), Nothing, erros)
        End If

    End Sub

#End Region

End Class
