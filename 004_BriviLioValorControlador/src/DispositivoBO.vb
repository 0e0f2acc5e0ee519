' Business object for one Dispositivo record, built like ContaPortalClienteBO: properties with a
' change flag, a _consultar that fills them from the DAL reader, and a _salvar that chooses
' between _incluir and _alterar. Each operation obtains its DAL from FabricaDeDados and passes it
' this object's BancoDeDados. Before an update, _registroFoiAlterado clones the object, reloads
' the clone from the database and compares the six data fields, so an unchanged object sends no
' UPDATE. _incluir returns the key it wrote, and _alterar returns it only when an update was sent.
Imports System.Data.Common

Imports BriviLio.Valor.Comum

Public Class DispositivoBO

#Region "ATRIBUTOS"

    'Atributos privados
    Private _conexao As DbConnection
    Private _dsSenha As String
    Private _dsSerie As String
    Private _icEServidorBD As Boolean
    Private _idDispositivo As Int32
    Private _nmDispositivo As String
    Private _nmUsuario As String

    'atributos da tabela
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Chooses the branch in _salvar; its setter never raises the change flag.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados 'Objeto responsável conexão com BD
    ''' <summary>
    ''' Raised by the data setters on a real change, cleared at the end of _consultar and exposed by
    ''' FoiAtualizado.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
#End Region

#Region "Construtor"

    ''' <summary>
    ''' Keeps the given connection holder, which every DAL call and every clone made by
    ''' _clonarObjeto use.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos Públicos"

    Public Property DsSenha() As String
        Get
            Return _dsSenha
        End Get
        Set(ByVal Value As String)
            ' The flag is raised only when the value differs; because VB treats Nothing and "" as
            ' equal, replacing Nothing with an empty string is not a change.
            If _dsSenha <> Value Then
                _dsSenha = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsSerie() As String
        Get
            Return _dsSerie
        End Get
        Set(ByVal Value As String)
            If _dsSerie <> Value Then
                _dsSerie = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcEServidorBD() As Boolean
        Get
            Return _icEServidorBD
        End Get
        Set(ByVal Value As Boolean)
            ' For a Boolean, only a real switch between True and False raises the change flag.
            If _icEServidorBD <> Value Then
                _icEServidorBD = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdDispositivo() As Int32
        Get
            Return _idDispositivo
        End Get
        Set(ByVal Value As Int32)
            If _idDispositivo <> Value Then
                _idDispositivo = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmDispositivo() As String
        Get
            Return _nmDispositivo
        End Get
        Set(ByVal Value As String)
            If _nmDispositivo <> Value Then
                _nmDispositivo = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmUsuario() As String
        Get
            Return _nmUsuario
        End Get
        Set(ByVal Value As String)
            If _nmUsuario <> Value Then
                _nmUsuario = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The checksum setter does not raise the change flag, so loading it in _consultar does not
    ''' count as an edit.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Value As Int32)
            _noCheckSum = Value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this does not mark the object as changed.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property

    Public Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
        Set(value As BancoDeDados)
            _BDados = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the fields directly, so the change flag keeps its value. IcEServidorBD becomes False,
    ''' and IdDispositivo and NoCheckSum become 0, the defaults Nothing gives those types.
    ''' NoEdicaoObjeto, IcSincronizando and BDados are kept.
    ''' </summary>
    Public Sub Limpar()

        _dsSenha = String.Empty
        _dsSerie = String.Empty
        _icEServidorBD = Nothing
        _idDispositivo = Nothing
        _nmDispositivo = String.Empty
        _nmUsuario = String.Empty
        _noCheckSum = Nothing

    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Métodos Friend"

    'Consulta
    Friend Sub _consultar()

        ' An IdDispositivo of 0 counts as not set, since Nothing equals 0 for Int32.
        If Me.IdDispositivo = Nothing Then Throw New Exception("Erro na consulta da Dispositivo, não foi informado o código para pesquisa")

        Dim dal As IDispositivoDAL = FabricaDeDados.FabricarDispositivoDAL()

        Dim dr As DbDataReader = Nothing
        Try

            ' Filters by key only; the three text filters are passed empty.
            dr = dal._consultar(Me.BDados, Me.IdDispositivo, "", "", "")
            ' Without a matching row the current values stay as they were, and the change flag is
            ' still cleared below.
            If dr.Read Then

                'Atribui dados nas propriedades
                If dr("DsSenha") IsNot DBNull.Value Then
                    Me.DsSenha = CType(dr("DsSenha"), String)
                Else
                    Me.DsSenha = String.Empty
                End If

                If dr("DsSerie") IsNot DBNull.Value Then
                    Me.DsSerie = CType(dr("DsSerie"), String)
                Else
                    Me.DsSerie = String.Empty
                End If

                If dr("IcEServidorBD") IsNot DBNull.Value Then
                    Me.IcEServidorBD = CType(dr("IcEServidorBD"), Boolean)
                Else
                    ' A NULL column becomes False, which cannot be told apart from a stored False.
                    Me.IcEServidorBD = Nothing
                End If

                If dr("IdDispositivo") IsNot DBNull.Value Then
                    Me.IdDispositivo = CType(dr("IdDispositivo"), Int32)
                Else
                    Me.IdDispositivo = Nothing
                End If

                If dr("NmDispositivo") IsNot DBNull.Value Then
                    Me.NmDispositivo = CType(dr("NmDispositivo"), String)
                Else
                    Me.NmDispositivo = String.Empty
                End If

                If dr("NmUsuario") IsNot DBNull.Value Then
                    Me.NmUsuario = CType(dr("NmUsuario"), String)
                Else
                    Me.NmUsuario = String.Empty
                End If

                ' Keeps the checksum the database reported when the object was loaded.
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = CType(dr("No_CheckSum"), Int32)
                Else
                    Me.NoCheckSum = Nothing
                End If

            End If

            'Toda vez que uma propriedade do objeto for alterada a
            'variável _icFoiAtualizado passará a ter o valor True
            'Já que objeto acabou de ser carregado, garantimos que 
            'não há alterações ainda pois o usuário não teve acesso ao objeto
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader whether the read succeeded or threw.
            If dr IsNot Nothing Then dr.Close()
        End Try

    End Sub 'Fim Consulta


    Friend Sub _salvar()
        Try
            ' Incluir and Alterar are followed as set; any other mode decides by asking the DAL
            ' whether the key already exists.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then 'Inclui regitro
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then 'Altera regitro
                Me._alterar()
            ElseIf FabricaDeDados.FabricarDispositivoDAL()._existe(Me.BDados, Me.IdDispositivo) Then 'Altera regitro
                Me._alterar()
            Else
                Me._incluir()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub 'Fim _salvar


    'Incluir
    Friend Function _incluir() As Int32
        Try
            Dim dal As IDispositivoDAL = FabricaDeDados.FabricarDispositivoDAL()
            ' A key of 0 triggers a request for the next identifier, set through the property. For
            ' example, with the key at 0 and the DAL answering 12, the record is inserted as 12
            ' and the method returns 12.
            If Me.IdDispositivo = Nothing Then
                Me.IdDispositivo = Me._consultarIdentificadorDispositivo(dal)
            End If

            Me._validar() 'Valida objeto antes de incluir


            dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
        Return IdDispositivo

    End Function 'Fim Incluir


    'Alterar
    Friend Function _alterar()

        Try
            ' Validation runs before the comparison read in _registroFoiAlterado.
            Me._validar() 'Valida objeto antes de alterar
            Dim dal As IDispositivoDAL = FabricaDeDados.FabricarDispositivoDAL()

            'Verifica se o objeto foi alterado antes de realizar a alteração
            'Caso não tenha sido alterado não vai no banco
            If Me._registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            Else
                ' Returns Nothing when the stored row already matches, and IdDispositivo after an
                ' update is sent.
                Return Nothing
            End If


        Catch ex As Exception
            Throw ex
        End Try
        Return IdDispositivo
    End Function 'Fim Alterar

    'Excluir
    Friend Sub _excluir()
        Try
            Dim dal As IDispositivoDAL = FabricaDeDados.FabricarDispositivoDAL()
            ' Deletes by key only, with no validation before the call.
            dal._excluir(Me.BDados, Me.IdDispositivo)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub 'Fim Excluir


    'Verifica se o registro foi alterado
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries this object's values and is then reloaded from the database, so it
        ' ends up holding the stored row. If the key is no longer found, the clone keeps the
        ' copied values, compares equal and the update is skipped.
        Dim objBD As DispositivoBO = Me._clonarObjeto()
        objBD._consultar()
        Return Not Me._objetoEIgual(objBD)
    End Function 'Fim _registroFoiAlterado

    Friend Function _clonarObjeto() As DispositivoBO

        ' Copies the six data fields through the setters; NoCheckSum, NoEdicaoObjeto and
        ' IcSincronizando are not copied.
        Dim objClone As New DispositivoBO(Me.BDados)
        With objClone

            .DsSenha = Me.DsSenha
            .DsSerie = Me.DsSerie
            .IcEServidorBD = Me.IcEServidorBD
            .IdDispositivo = Me.IdDispositivo
            .NmDispositivo = Me.NmDispositivo
            .NmUsuario = Me.NmUsuario
        End With

        Return objClone

    End Function 'Fim _clonarObjeto

    'Verifica se o objeto passado é igual ao atual
    Friend Function _objetoEIgual(ByVal DispositivoBO As DispositivoBO) As Boolean

        ' Checks the same six fields in order and returns False at the first difference; the
        ' checksum is not compared.
        With DispositivoBO
            If .DsSenha <> Me.DsSenha Then
                Return False
            ElseIf .DsSerie <> Me.DsSerie Then
                Return False
            ElseIf .IcEServidorBD <> Me.IcEServidorBD Then
                Return False
            ElseIf .IdDispositivo <> Me.IdDispositivo Then
                Return False
            ElseIf .NmDispositivo <> Me.NmDispositivo Then
                Return False
            ElseIf .NmUsuario <> Me.NmUsuario Then
                Return False
            End If
        End With
        Return True

    End Function 'Fim _objetoEIgual

#End Region

#Region "Métodos Privados"

    'Consulta a próxima chave válida para inlusão
    Private Function _consultarIdentificadorDispositivo(ByRef dal As IDispositivoDAL) As Int32
        ' Asks the DAL for the next key; _incluir calls this only when IdDispositivo is 0.
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    'Validações do negócio, aqui serão validadas obrigatoriedade de campos e etc.
    Private Sub _validar()
        Dim listaExceptions As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False

        If icErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdDispositivo.ToString()), Nothing, listaExceptions)
        End If

    End Sub 'Fim _validar

#End Region

End Class
