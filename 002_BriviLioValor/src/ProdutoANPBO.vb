''' <summary>
''' Classe que representara a tabela do banco de dados
''' 
''' </summary>
Public Class ProdutoANPBO

    Private _idConexaoCarregada As Integer

    ''' <summary>
    ''' The key is never generated on insert, and _validar rejects a zero key, so callers must
    ''' always supply CdProdutoANP.
    ''' </summary>
    Private _cdProdutoANP As Integer
    ''' <summary>
    ''' (Propriedade de banco de dados, pode ser nula: Não)
    ''' </summary>
    Public Property CdProdutoANP As Integer
        Get
            Return _cdProdutoANP
        End Get
        Set(value As Integer)
            If Not _cdProdutoANP = value Then
                _cdProdutoANP = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' (Propriedade de banco de dados, pode ser nula: Não)
    ''' </summary>
    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _nmProdutoANP As String
    ''' <summary>
    ''' (Propriedade de banco de dados, pode ser nula: Não)
    ''' </summary>
    Public Property NmProdutoANP As String
        Get
            Return _nmProdutoANP
        End Get
        Set(value As String)
            If Not _nmProdutoANP = value Then
                _nmProdutoANP = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' No flag here: the checksum is reloaded on every read and is not a user edit.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' (Propriedade de banco de dados, pode ser nula: Não)
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' (Propriedade de banco de dados, pode ser nula: Não)
    ''' </summary>
    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' (Propriedade de banco de dados, pode ser nula: Não)
    ''' </summary>
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Limpa o valor das propriedades
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Limpar()
        ' The fields are written directly, so clearing neither raises nor lowers the
        ' unsaved-changes flag. NoEdicaoObjeto keeps its value.
        _cdProdutoANP = 0
        _icSincronizado = False
        _nmProdutoANP = String.Empty
        _noCheckSum = 0
    End Sub

    Private _icFoiAtualizado As Boolean
    ''' <summary>
    ''' Metodo que informa se o objeto foi atualizado e ainda não foi salvo
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Método que recebo o banco de dados como parametro para trabalho
    ''' com multiplos bancos em uma única execução 
    ''' </summary>
    ''' <param name="BDados">banco de dados utilizado para as consultas</param>
    ''' <remarks></remarks>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Método responsável por consultar a table ProdutoANP
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _consultar()

        ' Zero means no key, and a query without a key is refused before any database work.
        If CdProdutoANP = 0 Then
            Throw New Exception("Erro na consulta da ProdutoANP, não foi informado o código para pesquisa")
        End If

        Dim DAL = FabricaDeDados.FabricarProdutoANPDAL
        Dim DRCons As Common.DbDataReader = Nothing

        Try
            With DAL
                DRCons = ._consultar(BDados, CdProdutoANP, "")

                ' When no row matches, the fields keep their current values and the method still
                ' returns normally.
                If DRCons.Read Then

                    If Not DRCons.Item("Cd_ProdutoANP") Is DBNull.Value Then
                        CdProdutoANP = DRCons.Item("Cd_ProdutoANP")
                    Else
                        CdProdutoANP = 0
                    End If

                    If Not DRCons.Item("Ic_Sincronizado") Is DBNull.Value Then
                        IcSincronizado = DRCons.Item("Ic_Sincronizado")
                    Else
                        IcSincronizado = False
                    End If

                    If Not DRCons.Item("Nm_ProdutoANP") Is DBNull.Value Then
                        NmProdutoANP = DRCons.Item("Nm_ProdutoANP")
                    Else
                        NmProdutoANP = String.Empty
                    End If

                    If Not DRCons.Item("No_CheckSum") Is DBNull.Value Then
                        NoCheckSum = DRCons.Item("No_CheckSum")
                    Else
                        NoCheckSum = String.Empty
                    End If
                
                End If

            End With
            ' Cleared after loading because the setters above raise the flag while the row is
            ' copied in. It is cleared even when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on both success and failure.
            If Not DRCons Is Nothing Then
                DRCons.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Metodo responsável por salvar dados na table ProdutoANP.
    ''' Primeiro verifica se é uma alteração ou uma inclusão
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _salvar()
        Try
            ' An explicit edit mode wins. Otherwise an existence check by key chooses between
            ' update and insert.
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
                Me._incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
                Me._alterar()
            Else
                With FabricaDeDados.FabricarProdutoANPDAL
                    If ._existe(BDados, CdProdutoANP) Then
                        Me._alterar()
                    Else
                        Me._incluir()
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Metodo responsável por realizar a inclusão dos dados do objeto na 
    ''' table ProdutoANP
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim DAL = FabricaDeDados.FabricarProdutoANPDAL
            ' Validation runs before the insert, so a zero CdProdutoANP stops the insert here.
            Me._validar()
            With DAL
                ._incluir(BDados, Me)
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            Me._validar()
            With FabricaDeDados.FabricarProdutoANPDAL
                ' The update is sent only when the stored row differs from this object.
                If Me._registroFoiAlterado Then
                    ._alterar(BDados, Me)
                End If
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            With FabricaDeDados.FabricarProdutoANPDAL
                ._excluir(BDados, CdProdutoANP)
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' Works on a copy so that reloading does not overwrite this object's pending values.
        Dim ProdutoANP = Me._clonarObjeto()
        ' If the row no longer exists, the copy keeps the values it was given and compares equal,
        ' so no update is sent.
        ProdutoANP._consultar()
        Return Not Me._objetoEIgual(ProdutoANP)
    End Function

    Friend Function _clonarObjeto() As ProdutoANPBO
        Dim ProdutoANP As New ProdutoANPBO(BDados)

        With ProdutoANP
            .CdProdutoANP = CdProdutoANP
            .IcSincronizado = IcSincronizado
            .NmProdutoANP = NmProdutoANP
        End With

        Return ProdutoANP
    End Function

    ''' <summary>
    ''' Only key, sync flag and name are compared. NoCheckSum and the edit mode never count as a
    ''' difference.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ProdutoANPBO As ProdutoANPBO) As Boolean
        With ProdutoANPBO
            If Not .CdProdutoANP = CdProdutoANP Then
                Return False
            ElseIf Not .IcSincronizado = IcSincronizado Then
                Return False
            ElseIf Not .NmProdutoANP = NmProdutoANP Then
                Return False
            End If
            Return True
        End With
    End Function

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' faz a consulta do valor identificador que é o proximo valor da primary key 
    ''' quando esta null na base de dados 
    ''' </summary>
    ''' <param name="dal">A classe Dal que permite acesso a rotina de consulta no banco de dados</param>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Private Function _consultarIdentificadorProdutoANP(ByRef dal As IProdutoANPDAL) As Integer
        With dal
            Return ._consultarIdentificador(BDados)
        End With
    End Function

    ''' <summary>
    ''' Método responsável por verificar inferegidades no objeto
    ''' antes de persistir na base de dados
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub _validar()
        Dim DAL = FabricaDeDados.FabricarProdutoANPDAL
        Dim ListaErros As New List(Of ExceptionValidacaoVO)

        Dim registroComErro As Boolean = False
        ' Records being written by synchronization skip all validation, including the required-key
        ' rule.
        If Me.IcSincronizando Then
            Return
        End If
        ' The stale-edit check runs only when the mode is Alterando. An update reached through the
        ' existence check in _salvar does not go through it.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
            With DAL
                Dim NoCheck = ._obterNoCheckSum(BDados, CdProdutoANP)
                If Not NoCheck = Me.NoCheckSum Then
                    ListaErros.Add(New ExceptionValidacaoVO("CdProdutoANP", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                    registroComErro = True
                End If
            End With
        End If
        ' The required-key rule applies to insert and update alike. Because it is checked after
        ' the stale check, one exception can carry both errors.
        If Me.CdProdutoANP = 0 Then
            ListaErros.Add(New ExceptionValidacaoVO("CdProdutoANP", "Obrigatório"))
            registroComErro = True
        End If
        ' Errors are collected first and thrown together as a single ErroValidacaoException.
        If registroComErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da ProdutoANP {0}",
                                                           CdProdutoANP.ToString), Nothing, ListaErros)
        End If
    End Sub

End Class
