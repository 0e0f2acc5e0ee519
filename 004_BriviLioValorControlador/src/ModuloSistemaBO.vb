' Holds one system-module record (id, name, checksum) and moves it to and from storage through the
' IModuloSistemaDAL made by FabricaDeDados. The flow matches the error-log class: setters flag
' changes, _consultar loads a row by id and clears the flag, and _salvar routes to insert or
' update by NoEdicaoObjeto or by a DAL existence check. Insert and update both validate first.
' Update re-reads the stored row through a clone and writes only when the id or name differs.
Imports System.Data.Common

Public Class ModuloSistemaBO
    Private _conexao As DbConnection
    Private _idModuloSistema As Int32
    Private _nmModuloSistema As String
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Nothing converts to False for a Boolean, so a new object reports no change.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property IdModuloSistema() As Int32
        Get
            Return _idModuloSistema
        End Get
        Set(ByVal value As Int32)
            ' The guard skips equal values, so reassigning the same id does not mark the object as
            ' changed.
            If _idModuloSistema = value Then Exit Property
            _idModuloSistema = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property NmModuloSistema() As String
        Get
            Return _nmModuloSistema
        End Get
        Set(ByVal value As String)
            If _nmModuloSistema = value Then Exit Property
            _nmModuloSistema = value
            _icFoiAtualizado = True
        End Set
    End Property


    ''' <summary>
    ''' The checksum setter and the ones below leave the changed flag untouched.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            _noCheckSum = value
        End Set
    End Property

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

    Public Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
        Set(ByVal value As BancoDeDados)
            _BDados = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the fields directly, so the changed flag and the edit mode keep their values.
    ''' </summary>
    Public Sub Limpar()
        _idModuloSistema = 0
        _nmModuloSistema = String.Empty
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()


        ' A zero key throws before any DAL call is made.
        If Me.IdModuloSistema = 0 Then
            Throw New Exception("Erro na consulta da ModuloSistema, não foi informado o código para pesquisa")
        End If

        Dim dal As IModuloSistemaDAL = FabricaDeDados.FabricarModuloSistemaDAL
        Dim drModuloSistemaa As DbDataReader = Nothing
        Try

            drModuloSistemaa = dal._consultar(Me.BDados, Me.IdModuloSistema, String.Empty)

            ' Only the first row is read. A missing row leaves the fields as they were, but the
            ' flag is still cleared below.
            If drModuloSistemaa.Read Then
                If drModuloSistemaa.Item("IdModuloSistema") IsNot DBNull.Value Then
                    Me.IdModuloSistema = CInt(drModuloSistemaa.Item("IdModuloSistema"))
                Else
                    Me.IdModuloSistema = 0
                End If
                If drModuloSistemaa.Item("NmModuloSistema") IsNot DBNull.Value Then
                    Me.NmModuloSistema = CStr(drModuloSistemaa.Item("NmModuloSistema"))
                Else
                    Me.NmModuloSistema = String.Empty
                End If
                If drModuloSistemaa.Item("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = CInt(drModuloSistemaa.Item("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If
            End If

            ' The setters raised the flag while loading, so it is cleared here to mark the loaded
            ' state as unchanged.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on success and on error.
            If drModuloSistemaa IsNot Nothing Then drModuloSistemaa.Close()
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else
                ' When neither mode is set, existence decides the path, and the checksum test in
                ' _validar is skipped because it only runs in Alteracao mode.
                If FabricaDeDados.FabricarModuloSistemaDAL._existe(Me.BDados, Me.IdModuloSistema) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Int32
        Try

            Dim dal As IModuloSistemaDAL = FabricaDeDados.FabricarModuloSistemaDAL
            ' The key is always taken from the DAL here, replacing any IdModuloSistema already
            ' set, and this happens before validation.
            Me.IdModuloSistema = _consultarIdentificadorModuloSistema(dal)
            Me._validar()

            dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try

            Me._validar()

            Dim dal As IModuloSistemaDAL = FabricaDeDados.FabricarModuloSistemaDAL

            ' No write is made when the stored row already has the same id and name.
            If Me._registroFoiAlterado = False Then
                Exit Function
            End If

            dal._alterar(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try

            Dim dal As IModuloSistemaDAL = FabricaDeDados.FabricarModuloSistemaDAL
            dal._excluir(Me.BDados, Me.IdModuloSistema)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        Dim objetoAntigo As ModuloSistemaBO
        ' The clone copies the id and name, then _consultar overwrites them from storage. With no
        ' stored row the copied values stay, the comparison returns equal, and the update is
        ' skipped.
        objetoAntigo = Me._clonarObjeto()
        objetoAntigo._consultar()
        Return Not Me._objetoEIgual(objetoAntigo)
    End Function

    Friend Function _clonarObjeto() As ModuloSistemaBO
        Dim objetoClone As ModuloSistemaBO
        objetoClone = New ModuloSistemaBO(Me.BDados)
        With objetoClone
            .IdModuloSistema = Me.IdModuloSistema
            .NmModuloSistema = Me.NmModuloSistema
        End With
        Return objetoClone
    End Function

    ''' <summary>
    ''' Only the id and the name are compared; a differing checksum alone counts as equal. Example:
    ''' name "Vendas" against a stored "Compras" returns False.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ModuloSistemaBO As ModuloSistemaBO) As Boolean
        With ModuloSistemaBO
            If .IdModuloSistema <> Me.IdModuloSistema Then
                Return False
            ElseIf .NmModuloSistema <> Me.NmModuloSistema Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

    Private Function _consultarIdentificadorModuloSistema(ByRef dal As IModuloSistemaDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()

        Dim dal As IModuloSistemaDAL = FabricaDeDados.FabricarModuloSistemaDAL
        Dim listaDeErros As New Generic.List(Of ExceptionValidacaoVO)
        Dim icHouveErro As Boolean = False

        Dim NoCheckSumAtual As Int32

        ' In Alteracao mode, a held checksum that differs from the stored one means the row was
        ' changed after it was read, and the update is refused.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then

            NoCheckSumAtual = dal._obterNoCheckSum(Me.BDados, Me.IdModuloSistema)

            If NoCheckSumAtual <> Me.NoCheckSum Then
                listaDeErros.Add(New ExceptionValidacaoVO("IdModuloSistema", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icHouveErro = True
            End If

        End If

        If Me.IdModuloSistema = 0 Then
            listaDeErros.Add(New ExceptionValidacaoVO("IdModuloSistema", "Obrigatório"))
            icHouveErro = True
        End If
        ' VB string equality also makes a Nothing name count as empty, so it fails this check too.
        If Me.NmModuloSistema = String.Empty Then
            listaDeErros.Add(New ExceptionValidacaoVO("NmModuloSistema", "Obrigatório"))
            icHouveErro = True
        End If

        ' All collected entries go out in one exception; an id of 0 with an empty name gives two
        ' entries.
        If icHouveErro = True Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdModuloSistema.ToString), Nothing, listaDeErros)
        End If

    End Sub

End Class
