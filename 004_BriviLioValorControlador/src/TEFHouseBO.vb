' Holds one TEFHouse record in memory and moves it to and from the database through the
' ITEFHouseDAL that FabricaDeDados returns. It uses the BancoDeDados given at construction or
' later through DefinirBDados. _consultar loads the fields by IdTefHouse. _salvar sends the object
' to _incluir or _alterar according to NoEdicaoObjeto or, when that is neither, according to
' whether the row exists, and _excluir deletes by id. Before writing, _alterar reloads a clone
' from the database and compares it, so an update is sent only when the description or id differ.
' Property setters raise a changed flag that FoiAtualizado reports and that _consultar clears
' after loading.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class TEFHouseBO
#Region "Atributos"

    Private _conexao As DbConnection

    Private _dsTefHouse As String

    Private _idTefHouse As Integer

    Private _noCheckSum As Integer

    Private _noEdicaoObjeto As Enumerador.TipoEdicao

    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
#End Region

#Region "Propriedade"
    '		Propriedade: DsTefHouse

    Public Property DsTefHouse As String
        Get
            Return Me._dsTefHouse
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing and an empty string as equal, so assigning "" to a
            ' description that was never set neither stores it nor marks the object as changed.
            If Me._dsTefHouse = value Then Exit Property
            Me._dsTefHouse = value
            ' Only a real change reaches here, and FoiAtualizado then reports True until the next
            ' _consultar clears it.
            Me._icFoiAtualizado = True
        End Set
    End Property

    '		Propriedade: IdTefHouse

    Public Property IdTefHouse As Integer
        Get
            Return Me._idTefHouse
        End Get
        Set(ByVal value As Integer)
            If Me._idTefHouse = value Then Exit Property
            Me._idTefHouse = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    '		Propriedade: No_CheckSum

    Public Property NoCheckSum As Integer
        Get
            Return Me._noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Unlike the other setters, the checksum setter does not raise the changed flag, so
            ' setting it alone leaves FoiAtualizado as it was.
            Me._noCheckSum = value
        End Set
    End Property

    '		Propriedade: NoEdicaoObjeto

    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(ByVal value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property

    '		Propriedade: Conexão com o banco

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
#End Region

#Region "Includes"
    '		Inclui os metodos de persistencia BO

    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "Metodos de Classe"
    '		Limpa conteudo da classe

    Public Sub Limpar()

        ' Fields are written directly rather than through the properties, so clearing does not
        ' raise the changed flag; the numeric Nothing assignments store 0.
        Me._dsTefHouse = String.Empty
        Me._idTefHouse = Nothing
        Me._noCheckSum = Nothing

    End Sub

#End Region

#Region "Metodos DAO"

    ''' <summary>
    ''' Changed flag. The DsTefHouse and IdTefHouse setters set it to True when a value actually
    ''' differs, and the end of _consultar resets it to False.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Friend Sub _consultar()

        ' An Integer compared with Nothing is a test for 0, so an id of 0 counts as not informed
        ' and the lookup stops before any database call.
        If Me.IdTefHouse = Nothing Then
            Throw New Exception("Erro na consulta da TEFHouse, não foi informado o código para pesquisa")
        End If

        Dim TEFHouseDAL As ITEFHouseDAL
        TEFHouseDAL = FabricaDeDados.FabricarTEFHouseDAL

        Dim Rst As DbDataReader = Nothing

        Try

            'Pesquisa o regir utilizando o DAL
            Rst = TEFHouseDAL._consultar(Me.BDados, Me.IdTefHouse, "")

            'Efetua o preenchimento do objeto de dados com os valores do objeto de acesso a dados
            If Rst.Read Then
                If Not Rst("DsTefHouse") Is DBNull.Value Then
                    Me.DsTefHouse = Rst("DsTefHouse")
                Else
                    Me.DsTefHouse = String.Empty
                End If
                If Not Rst("IdTefHouse") Is DBNull.Value Then
                    Me.IdTefHouse = Rst("IdTefHouse")
                Else
                    Me.IdTefHouse = Nothing
                End If
                If Not Rst("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = Rst("No_CheckSum")
                Else
                    Me.NoCheckSum = Nothing
                End If
            End If

            'Define o objeto como sendo não alterado
            Me._icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether the fill succeeded or threw; Rst is checked because the
            ' DAL call may have failed before assigning it.
            If Not Rst Is Nothing Then
                Rst.Close()
            End If
        End Try

    End Sub

    Friend Sub _salvar()

        Try
            'Efetua a chamada do metodo de salvar de acordo com a ação do usuário neste objeto
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                ' Neither Incluir nor Alterar was set, so the database decides: an existing row
                ' with this id is updated, otherwise a new one is inserted.
                Dim Dal As ITEFHouseDAL
                Dal = FabricaDeDados.FabricarTEFHouseDAL
                If Dal._existe(Me.BDados, Me.IdTefHouse) Then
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
            Dim TEFHouseDAL As ITEFHouseDAL
            TEFHouseDAL = FabricaDeDados.FabricarTEFHouseDAL

            '			Chama o metodo para obter a numeração automatica
            If Me.IdTefHouse = Nothing Then
                Me.IdTefHouse = Me._consultarIdentificadorTEFHouse(TEFHouseDAL)
            End If

            '			Efetua a validacao dos dados
            Me._validar()

            '			Inclui os registros no banco de dados
            TEFHouseDAL._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

        Return Me.IdTefHouse

    End Function

    Friend Function _alterar()

        Try
            '			Efetua a validacao dos dados
            Me._validar()

            '			Obtem o objeto de acesso a dados
            Dim TEFHouseDAL As ITEFHouseDAL
            TEFHouseDAL = FabricaDeDados.FabricarTEFHouseDAL

            '			Verifica se o registro foi alterado
            If Me._registroFoiAlterado Then

                '				Altera os registros no banco de dados
                TEFHouseDAL._alterar(Me.BDados, Me)

            Else
                Exit Function
            End If
        Catch ex As Exception
            Throw ex
        End Try

        Return Me.IdTefHouse

    End Function

    Friend Sub _excluir()
        Try
            Dim TEFHouseDAL As ITEFHouseDAL
            TEFHouseDAL = FabricaDeDados.FabricarTEFHouseDAL

            TEFHouseDAL._excluir(Me.BDados, Me.IdTefHouse)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        Dim OBJ As TEFHouseBO

        ' The clone starts with this object's current values and is then overwritten from the
        ' database by id, so comparing it with Me shows whether a compared field differs from what
        ' is stored. Example: Me has description B and the stored row has A, so the clone ends
        ' with A and the result is True.
        OBJ = Me._clonarObjeto
        OBJ._consultar()

        Return Not Me._objetoEIgual(OBJ)

    End Function

    Friend Function _clonarObjeto() As TEFHouseBO
        Dim ObjetoCopia As TEFHouseBO

        ObjetoCopia = New TEFHouseBO(Me.BDados)
        With ObjetoCopia
            .DsTefHouse = Me.DsTefHouse
            .IdTefHouse = Me.IdTefHouse

        End With

        Return ObjetoCopia

    End Function

    Friend Function _objetoEIgual(ByVal TEFHouseBO As TEFHouseBO) As Boolean

        With TEFHouseBO
            ' Only the description and the id are compared; the checksum takes no part in the
            ' comparison.
            If Not .DsTefHouse = Me.DsTefHouse Then
                Return False
            End If
            If Not .IdTefHouse = Me.IdTefHouse Then
                Return False
            End If

        End With

        Return True

    End Function

    Private Function _consultarIdentificadorTEFHouse(ByRef dal As ITEFHouseDAL) As Integer

        Return dal._consultarIdentificador(Me.BDados)

    End Function

    Private Sub _validar()
        Dim ex As List(Of ExceptionValidacaoVO)
        ex = New List(Of ExceptionValidacaoVO)()

        Dim isErroValidacao As Boolean = False

        If isErroValidacao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdTefHouse.ToString), Nothing, ex)
        End If

    End Sub
#End Region
End Class
