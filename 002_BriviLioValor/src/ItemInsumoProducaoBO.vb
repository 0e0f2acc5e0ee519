' Holds one production input item, keyed by user, production and product codes, and moves it
' between memory and the database through the DAL from FabricaDeDados, passing along the shared
' BancoDeDados handle. _consultar loads the key's row and clears the change flag that the property
' setters raise. _salvar picks insert or update from NoEdicaoObjeto, or asks the DAL whether the
' key exists. Both paths run _validar first. An update is written only when a fresh read of the
' stored row differs in the fields _objetoEIgual compares.
Imports System.Transactions


Public Class ItemInsumoProducaoBO

#Region " Atributos "

    'Valor que reflete o valor do banco, atributos da tabela
    Private _conexao As System.Data.Common.DbConnection
    Private _cdKardex As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdProducaoProduto As Integer
    Private _cdProduto As Integer
    Private _cdProdutoProduzido As Integer
    Private _icSincronizado As Integer
    Private _qtUnidade As Decimal
    Private _nmProduto As String
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chosen by the caller before _salvar; it decides between insert and update and whether
    ''' _validar runs the checksum check.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so no checksum check runs for this object.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Change flag: a setter raises it only when the new value differs, and _consultar clears it
    ''' after loading.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
#End Region

#Region " Construtor/Destructor "
    ''' <summary>
    ''' The handle is stored as given and used by every DAL call this object makes.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub
#End Region

#Region " Propriedades "


    Public Property CdKardex As Integer
        Get
            Return _cdKardex
        End Get
        Set(value As Integer)
            If _cdKardex = value Then Exit Property

            _cdKardex = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If _cdPessoaUsuaria = value Then Exit Property

            _cdPessoaUsuaria = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property CdProducaoProduto As Integer
        Get
            Return _cdProducaoProduto
        End Get
        Set(value As Integer)
            If _cdProducaoProduto = value Then Exit Property

            _cdProducaoProduto = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property CdProduto As Integer
        Get
            Return _cdProduto
        End Get
        Set(value As Integer)
            If _cdProduto = value Then Exit Property

            _cdProduto = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property CdProdutoProduzido As Integer
        Get
            Return _cdProdutoProduzido
        End Get
        Set(value As Integer)
            If _cdProdutoProduzido = value Then Exit Property

            _cdProdutoProduzido = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property IcSincronizado As Integer
        Get
            Return _icSincronizado
        End Get
        Set(value As Integer)
            If _icSincronizado = value Then Exit Property

            _icSincronizado = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property QtUnidade As Decimal
        Get
            Return _qtUnidade
        End Get
        Set(value As Decimal)
            If _qtUnidade = value Then Exit Property

            _qtUnidade = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property NmProduto As String
        Get
            Return _nmProduto
        End Get
        Set(value As String)
            If _nmProduto = value Then Exit Property

            _nmProduto = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Unlike the data properties, this setter does not raise the change flag; the value holds the
    ''' row checksum that _validar compares against the database.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property


    ''' <summary>
    ''' Changing the edit mode does not mark the object as changed.
    ''' </summary>
    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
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

#Region " Métodos " 
    ''' <summary>
    ''' Zeroes the key and data fields and empties the name, bypassing the setters. The change flag,
    ''' edit mode and IcSincronizando keep their values.
    ''' </summary>
    Public Sub Limpar()
        Me._cdKardex = Nothing
        Me._cdPessoaUsuaria = Nothing
        Me._cdProducaoProduto = Nothing
        Me._cdProduto = Nothing
        Me._cdProdutoProduzido = Nothing
        Me._icSincronizado = Nothing
        Me._qtUnidade = Nothing
        Me._nmProduto = String.Empty
        Me._noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' True once any data property setter received a different value since construction or the last
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    ''' <summary>
    ''' Swaps the database handle used by later DAL calls, for example to join another connection or
    ''' transaction.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    
#Region " Métodos friends "
    ''' <summary>
    ''' All three key codes must be non-zero; Nothing on an Integer compares as 0, so a key part of
    ''' 0 is rejected.
    ''' </summary>
    Friend Sub _consultar()
        If Me.CdPessoaUsuaria = Nothing Or Me.CdProducaoProduto = Nothing Or Me.CdProduto = Nothing Then
            Throw New Exception("Erro na consulta da ItemInsumoProducao, não foi informado o código para pesquisa")
        End If

        Dim objDAL As IItemInsumoProducaoDAL = FabricaDeDados.FabricarItemInsumoProducaoDAL()
        Dim lrDados As System.Data.Common.DbDataReader = Nothing

        Try
            ' The key is sent to the DAL, which returns an open reader that is closed in Finally
            ' whether or not the read succeeds.
            lrDados = objDAL._consultar(Me.BDados, Me.CdPessoaUsuaria,
                                                  Me.CdProducaoProduto,
                                                  Me.CdProduto)

            'Verificar se algum registro foi encontrado
            If (lrDados.Read()) Then

                ' Only the first row is read. If no row comes back, every property keeps its
                ' current value, yet the change flag is still cleared below.
                If Not lrDados("Cd_Kardex") Is DBNull.Value Then
                    Me.CdKardex = lrDados("Cd_Kardex")
                Else
                    Me.CdKardex = Nothing
                End If

                If Not lrDados("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = lrDados("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If

                If Not lrDados("Cd_ProducaoProduto") Is DBNull.Value Then
                    Me.CdProducaoProduto = lrDados("Cd_ProducaoProduto")
                Else
                    Me.CdProducaoProduto = Nothing
                End If

                If Not lrDados("Cd_Produto") Is DBNull.Value Then
                    Me.CdProduto = lrDados("Cd_Produto")
                Else
                    Me.CdProduto = Nothing
                End If

                If Not lrDados("Cd_ProdutoProduzido") Is DBNull.Value Then
                    Me.CdProdutoProduzido = lrDados("Cd_ProdutoProduzido")
                Else
                    Me.CdProdutoProduzido = Nothing
                End If

                If Not lrDados("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = lrDados("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If

                If Not lrDados("Qt_Unidade") Is DBNull.Value Then
                    Me.QtUnidade = lrDados("Qt_Unidade")
                Else
                    Me.QtUnidade = Nothing
                End If

                If Not lrDados("Nm_Produto") Is DBNull.Value Then
                    Me.NmProduto = lrDados("Nm_Produto")
                Else
                    Me.NmProduto = String.Empty
                End If

                ' A NULL checksum becomes 0. In alterar mode that 0 is later compared with the
                ' stored checksum.
                If Not lrDados("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = lrDados("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' The setters above raised the change flag while loading, so it is reset here to show
            ' the object matches the database.
            Me._icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally

            'Aqui pode-se adicionar códigos que precisam ser executados independemente se ocorrer erro ou não
            'É executado depois do Try/Catch

            If (lrDados IsNot Nothing) Then
                lrDados.Close()
            End If

        End Try

    End Sub

    Friend Sub _salvar()

        Try
            ' An explicit edit mode wins. In any other mode the DAL's existence check on the key
            ' chooses the path instead.
            If Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.alterar Then
                Me._alterar()

            Else

                Dim _dal As IItemInsumoProducaoDAL = FabricaDeDados.FabricarItemInsumoProducaoDAL()
                'Caso contrário verificamos se existe, e definimos o flag como deve ser executado
                If _dal._existe(Me.BDados, Me.CdPessoaUsuaria,
                                           Me.CdProducaoProduto,
                                           Me.CdProduto) Then

                    ' On this path NoEdicaoObjeto is not alterar, so _validar skips the checksum
                    ' check for the update.
                    Me._alterar()
                Else

                    Me._incluir()
                End If

            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Validates, then hands this whole object to the DAL insert. The result is always 0.
    ''' </summary>
    Friend Function _incluir() As Integer

        Try

            'Obter a DAL
            Dim objDAL As IItemInsumoProducaoDAL = FabricaDeDados.FabricarItemInsumoProducaoDAL()

            'Validar
            _validar()

            'Chamar a inclusão
            objDAL._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Validation runs first, so a stale checksum throws before any comparison with the database.
    ''' </summary>
    Friend Function _alterar()

        'Validar
        Try
            _validar()

            'Obter a DAL
            Dim _dal As IItemInsumoProducaoDAL = FabricaDeDados.FabricarItemInsumoProducaoDAL()

            'Comparar com os dados do banco
            If _registroFoiAlterado() Then
                'Chamar a alteração
                _dal._alterar(Me.BDados, Me)

            End If

            'Se não, o objeto está sendo salvo sem modificação, então nada precisa ser feito

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()

        Try
            'Obter a DAL
            Dim _dal As IItemInsumoProducaoDAL = FabricaDeDados.FabricarItemInsumoProducaoDAL()
            _dal._excluir(Me.BDados, Me.CdPessoaUsuaria,
                                    Me.CdProducaoProduto,
                                    Me.CdProduto)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region " Validar e consistencia dos dados " ' A logica de negocio é iniciada aqui.
    ''' <summary>
    ''' Copies this object's keys and data into a clone, then reloads the clone from the database.
    ''' Example: if memory has QtUnidade 3 and the row has 2, the clone holds 2, the objects differ
    ''' and True is returned. If no row exists, the clone keeps the copied values and False is
    ''' returned.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        'Verificar se o registro no banco é diferente do passado
        Dim itemInsumoProducaoBOAuxiliar = _clonarObjeto()
        itemInsumoProducaoBOAuxiliar._consultar()

        'Para isso utiliza-se o _objetoEIgual que ver se o conteúdo é identico
        Return Not _objetoEIgual(itemInsumoProducaoBOAuxiliar)

    End Function

    ''' <summary>
    ''' Copies only the seven fields _objetoEIgual compares. NmProduto, NoCheckSum, the edit mode
    ''' and IcSincronizando stay at their defaults on the clone.
    ''' </summary>
    Friend Function _clonarObjeto() As ItemInsumoProducaoBO

        'Instânciar e atribuir os atributos deste objeto ao clone
        Dim aRetorno As New ItemInsumoProducaoBO(Me.BDados)
        With aRetorno
            .CdKardex = Me.CdKardex
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProducaoProduto = Me.CdProducaoProduto
            .CdProduto = Me.CdProduto
            .CdProdutoProduzido = Me.CdProdutoProduzido
            .IcSincronizado = Me.IcSincronizado
            .QtUnidade = Me.QtUnidade
        End With
        Return aRetorno

    End Function


    ''' <summary>
    ''' Fields are compared in declaration order, and the first difference returns False. NmProduto
    ''' and NoCheckSum are not compared, so a change only to the name never causes an update.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ItemInsumoProducaoBO As ItemInsumoProducaoBO) As Boolean
        With ItemInsumoProducaoBO

            If Not .CdKardex = Me.CdKardex Then
                Return False
            ElseIf Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then
                Return False
            ElseIf Not .CdProducaoProduto = Me.CdProducaoProduto Then
                Return False
            ElseIf Not .CdProduto = Me.CdProduto Then
                Return False
            ElseIf Not .CdProdutoProduzido = Me.CdProdutoProduzido Then
                Return False
            ElseIf Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            ElseIf Not .QtUnidade = Me.QtUnidade Then
                Return False

            Else
                Return True

            End If
        End With
    End Function

    ''' <summary>
    ''' Asks the DAL for an identifier using only the database handle and returns it unchanged.
    ''' </summary>
    Private Function _consultarIdentificadorItemInsumoProducao(ByRef dal As IItemInsumoProducaoDAL) As Integer
        Dim id As Integer

        id = dal._consultarIdentificador(Me.BDados)

        Return id
    End Function

    ''' <summary>
    ''' Collects validation failures in a list and throws one ErroValidacaoException carrying all of
    ''' them.
    ''' </summary>
    Private Sub _validar()

        Dim dal = FabricaDeDados.FabricarItemInsumoProducaoDAL()
        Dim lista As New List(Of ExceptionValidacaoVO)
        Dim existeExcessoes As Boolean = False

        'Como este método é chamado recursivamente durante certas operações de negócio,
        'e algumas das regras de negócio onde modificam os dados durante a execução, 
        'propriedades que estão sendo alteradas recursivamente por rotinas  causando loop recurssivo que gera StackEstouradoException.

        'Este código dá uma volta nesta situação, assim cada objeto é validado 1 único vez
        '-------------------------------------------------------------------------------------
        If Me.IcSincronizando Then Exit Sub
        '-------------------------------------------------------------------------------------
        'Aqui vocés podem especificar a mensagem traduzida como parâmetros para DependenciaException


        ''-------------------------------------------------------------------------------------
        ''Validações de CheckSum para controle de alterações simultantes apenas em modo Disconnected
        Dim noCheckSumAuxiliar As Integer

        ' Only alterar mode checks the checksum. Example: the object was loaded with checksum 5
        ' and another save has since stored 6, so 6 differs from 5 and the save is refused.
        If Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.alterar Then

            noCheckSumAuxiliar = dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria,
                                           Me.CdProducaoProduto,
                                           Me.CdProduto)
            If noCheckSumAuxiliar <> Me.NoCheckSum Then
                lista.Add(New ExceptionValidacaoVO("CdItemInsumoProducao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeExcessoes = True
            End If

        End If
        ''-------------------------------------------------------------------------------------

        'Se existir problemas de dependências lançar a exceção
        If existeExcessoes Then
            ' The message names the production code, and the list holds the individual failures
            ' for the caller.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdProducaoProduto.ToString()), Nothing, lista)
        End If

    End Sub


#End Region

#End Region

End Class
