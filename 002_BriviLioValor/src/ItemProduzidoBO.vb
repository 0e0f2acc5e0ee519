' Holds one produced-item record, identified by user, production and product codes, and moves it
' between memory and the database through the DAL that FabricaDeDados builds. Data setters mark
' the object dirty only when a value really changes, and _consultar loads a row and then clears
' that mark. _salvar chooses insert or update from NoEdicaoObjeto, and asks the DAL whether the
' key exists when neither mode is set. Inserts and updates first run _validar, whose checksum
' check rejects an update based on stale data. Updates then reload the stored row into a clone and
' write only when the compared fields differ.
Option Explicit On

Public Class ItemProduzidoBO

#Region "Atributos privados da classe ItemProduzido"

    Private _conexao As Common.DbConnection
    Private _cdKardex As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdProducaoProduto As Integer
    Private _cdProduto As Integer
    Private _icSincronizado As Integer
    Private _qtUnidade As Decimal
    Private _nmProduto As String
#End Region

#Region "Atributos e métodos uteis a classe"

    ''' <summary>
    ''' Checksum loaded with the row in _consultar. In Alterando mode _validar compares it with the
    ''' database's current value. Setting it does not mark the object dirty.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Edit mode that drives the insert-or-update choice in _salvar and whether _validar runs its
    ''' checksum check.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so _incluir and _alterar go to the DAL with no checks
    ''' at all.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag: raised by the data setters on a real change, cleared at the end of _consultar,
    ''' and reported by FoiAtualizado.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades acessiveis da classe "

    Public Property CdKardex() As Integer
        Get
            Return _cdKardex
        End Get
        Set(ByVal value As Integer)
            ' Only a differing value raises the dirty flag, so writing the same value back leaves
            ' the flag as it was.
            If _cdKardex <> value Then
                _cdKardex = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdProducaoProduto() As Integer
        Get
            Return _cdProducaoProduto
        End Get
        Set(ByVal value As Integer)
            If _cdProducaoProduto <> value Then
                _cdProducaoProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdProduto() As Integer
        Get
            Return _cdProduto
        End Get
        Set(ByVal value As Integer)
            If _cdProduto <> value Then
                _cdProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Integer
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Integer)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property QtUnidade() As Decimal
        Get
            Return _qtUnidade
        End Get
        Set(ByVal value As Decimal)
            If _qtUnidade <> value Then
                _qtUnidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmProduto() As String
        Get
            Return _nmProduto
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing as equal to an empty string, so changing
            ' NmProduto from Nothing to "" does not mark the object dirty.
            If _nmProduto <> value Then
                _nmProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property
    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

#Region "Métodos do objeto " 


    ''' <summary>
    ''' Resets the data fields and the checksum, but leaves the edit mode, the sync flag, the
    ''' database handle and the dirty flag unchanged.
    ''' </summary>
    Public Sub Limpar() 
        _cdKardex = 0
        _cdPessoaUsuaria = 0
        _cdProducaoProduto = 0
        _cdProduto = 0
        _icSincronizado = 0
        _qtUnidade = 0D
        _nmProduto = String.Empty
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos de persistência"

    Friend Sub _consultar()

        ' All three key codes must be non-zero before a lookup; a zero in any of them throws
        ' before the DAL is touched.
        If CdPessoaUsuaria = 0 OrElse CdProducaoProduto = 0 OrElse CdProduto = 0 Then
            Throw New Exception("Erro na consulta da ItemProduzido, não foi informado o código para pesquisa")
        End If

        Dim dal As IItemProduzidoDAL = FabricaDeDados.FabricarItemProduzidoDAL
        Dim dr As Common.DbDataReader = Nothing
        Try

            dr = dal._consultar(BDados, CdPessoaUsuaria, CdProducaoProduto, CdProduto)

            ' Only the first row is read. When no row comes back the fields keep their current
            ' values, and each column that is DBNull becomes 0 or an empty string.
            If dr.Read Then

                If dr("Cd_Kardex") IsNot DBNull.Value Then
                    Me.CdKardex = CInt(dr("Cd_Kardex"))
                Else
                    Me.CdKardex = 0
                End If
                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = 0
                End If
                If dr("Cd_ProducaoProduto") IsNot DBNull.Value Then
                    Me.CdProducaoProduto = CInt(dr("Cd_ProducaoProduto"))
                Else
                    Me.CdProducaoProduto = 0
                End If
                If dr("Cd_Produto") IsNot DBNull.Value Then
                    Me.CdProduto = CInt(dr("Cd_Produto"))
                Else
                    Me.CdProduto = 0
                End If
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = CInt(dr("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = 0
                End If
                If dr("Qt_Unidade") IsNot DBNull.Value Then
                    Me.QtUnidade = CDec(dr("Qt_Unidade"))
                Else
                    Me.QtUnidade = 0D
                End If
                If dr("Nm_Produto") IsNot DBNull.Value Then
                    Me.NmProduto = CStr(dr("Nm_Produto"))
                Else
                    Me.NmProduto = String.Empty
                End If
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = CInt(dr("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If

            End If
            ' Runs whether or not a row was found. A fresh load therefore reports not updated,
            ' even though the setters above raised the flag.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Closing in Finally releases the reader even when a conversion above throws.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

    Friend Sub _salvar()


        Try


            ' An explicit mode wins. Any other mode falls back to an existence check by key, and
            ' in that path _validar skips its checksum check because the mode is not Alterando.
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
                Me._incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
                Me._alterar()
            Else

                Dim dal As IItemProduzidoDAL = FabricaDeDados.FabricarItemProduzidoDAL
                If dal._existe(BDados, CdPessoaUsuaria, CdProducaoProduto, CdProduto) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If

            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer

        Try

            Dim dal As IItemProduzidoDAL = FabricaDeDados.FabricarItemProduzidoDAL
            _validar()
            dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Function _alterar()
        Try
            _validar()

            Dim dal As IItemProduzidoDAL = FabricaDeDados.FabricarItemProduzidoDAL

            ' The DAL write is skipped when the stored row matches on the compared fields, so a
            ' save with no real change costs one read and no update.
            If _registroFoiAlterado() = False Then
            Else
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try

            Dim dal As IItemProduzidoDAL = FabricaDeDados.FabricarItemProduzidoDAL
            dal._excluir(BDados, CdPessoaUsuaria, CdProducaoProduto, CdProduto)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Valida se o registro atual foi alterado em relação ao registro salvo no banco de dados
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries the key codes, and _consultar then overwrites its fields with the
        ' stored row. If no row is found, the clone keeps the copied values and the result is "not
        ' changed".
        Dim objetoAtualDoBancoDeDados As ItemProduzidoBO = _clonarObjeto()
        objetoAtualDoBancoDeDados._consultar()
        Return Not _objetoEIgual(objetoAtualDoBancoDeDados)

    End Function
    ''' <summary>
    ''' Copia todas as propriedades desta classe para a ItemProduzidoBO retornada
    ''' </summary>
    Friend Function _clonarObjeto() As ItemProduzidoBO
        ' The clone shares this object's BancoDeDados. Only the six fields that _objetoEIgual
        ' compares are copied; NmProduto and NoCheckSum are not.
        Dim _clone As New ItemProduzidoBO(Me.BDados)
        With _clone

            .CdKardex = Me.CdKardex
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProducaoProduto = Me.CdProducaoProduto
            .CdProduto = Me.CdProduto
            .IcSincronizado = Me.IcSincronizado
            .QtUnidade = Me.QtUnidade

        End With
        Return _clone
    End Function
    ''' <summary>
    ''' Faz a comparação entre dois objetos para verificar se são iguais
    ''' </summary>
    ''' <param name="ItemProduzidoBO">Objeto que deve ser comparado com o objeto atual</param>
    Friend Function _objetoEIgual(ByVal ItemProduzidoBO As ItemProduzidoBO) As Boolean
        With ItemProduzidoBO

            ' NmProduto and NoCheckSum take no part in the comparison, so a change only in the
            ' product name counts as no change for _alterar.
            If Not .CdKardex = Me.CdKardex Then Return False
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            If Not .CdProducaoProduto = Me.CdProducaoProduto Then Return False
            If Not .CdProduto = Me.CdProduto Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
            If Not .QtUnidade = Me.QtUnidade Then Return False

        End With
        'Retorna que o resultados são iguais
        Return True
    End Function
    Private Function _consultarIdentificadorItemProduzido(ByRef dal As IItemProduzidoDAL) As Integer

        ' Returns whatever identifier the DAL reports for the current database handle.
        Return dal._consultarIdentificador(BDados)

    End Function

#End Region

#Region "Validação do objeto ItemProduzido"

    Private Sub _validar()

        Dim dal As IItemProduzidoDAL = FabricaDeDados.FabricarItemProduzidoDAL
        Dim exceptionsDeValidacao As New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = False


        If IcSincronizando Then
            Exit Sub
        End If


        ' Optimistic check that runs only in Alterando mode. Example: an object loaded with
        ' checksum 7 against a database that now returns 8 fails here, and the update is refused
        ' with a request for a fresh query.
        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then

            Dim noChecksumAtualNoBanco As Integer = dal._obterNoCheckSum(BDados, CdPessoaUsuaria, CdProducaoProduto, CdProduto)
            If Not noChecksumAtualNoBanco = Me.NoCheckSum Then
                exceptionsDeValidacao.Add(New ExceptionValidacaoVO("CdItemProduzido", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If


        ' Failures are first collected into the list and then raised together as one
        ' ErroValidacaoException whose message shows CdProducaoProduto.
        If erro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdProducaoProduto.ToString), Nothing, exceptionsDeValidacao)
        End If

    End Sub

#End Region


End Class
