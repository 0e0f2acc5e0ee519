' Holds one LacresMDFe record, identified by CdPessoaUsuaria, DsLacreMDFe and NoMDFe together, and
' loads, saves and deletes it through the ILacresMDFeDAL that FabricaDeDados builds. Data property
' setters mark the object changed when a value differs, and _consultar clears that mark after
' filling it. _salvar chooses insert or update from NoEdicaoObjeto, or asks the DAL whether the
' key exists. An update reaches the DAL only when a reloaded clone differs, and validation checks
' nothing but the stored checksum on Alterar edits.
Imports BriviLio.Valor.Comum

Public Class LacresMDFeBO

#Region "Atributos"
    Private _conexao As Data.Common.DbConnection
    Private _cdPessoaUsuaria As Integer
    Private _dsLacreMDFe As String
    Private _icSincronizado As Boolean
    Private _noMDFe As Integer
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by the tracked setters on a real change and cleared after _consultar; NoCheckSum,
    ''' NoEdicaoObjeto, IcSincronizando and Limpar leave it alone.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#End Region

#Region "Construtores"

    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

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

    Public Property DsLacreMDFe() As String
        Get
            Return _dsLacreMDFe
        End Get
        Set(ByVal value As String)
            ' Nothing and String.Empty compare equal in VB, so swapping one for the other does not
            ' mark the object changed.
            If _dsLacreMDFe <> value Then
                _dsLacreMDFe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoMDFe() As Integer
        Get
            Return _noMDFe
        End Get
        Set(ByVal value As Integer)
            If _noMDFe <> value Then
                _noMDFe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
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

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property


#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Resets the fields directly without the setters, so the changed flag and edit mode are kept.
    ''' </summary>
    Public Sub Limpar()

        _cdPessoaUsuaria = 0
        _dsLacreMDFe = String.Empty
        _icSincronizado = False
        _noMDFe = 0
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "Métodos Internos"

    ''' <summary>
    ''' Needs nonzero CdPessoaUsuaria, a non-empty DsLacreMDFe and nonzero NoMDFe; user 3 with a
    ''' description but NoMDFe 0 throws before any DAL call. A Nothing description counts as empty
    ''' here.
    ''' </summary>
    Friend Sub _consultar()
        If Not (Me.CdPessoaUsuaria <> 0 AndAlso Me.DsLacreMDFe <> "") OrElse Me.NoMDFe = 0 Then
            Throw New Exception("Erro na consulta da LacresMDFe, não foi informado o código para pesquisa")
        End If
        Dim dal As ILacresMDFeDAL = FabricaDeDados.FabricarLacresMDFeDAL
        Dim reader As Data.Common.DbDataReader = Nothing

        Try
            With dal
                reader = ._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.DsLacreMDFe, Me.NoMDFe)

                ' Only the first row is read; with no row the fields keep their values and the
                ' changed flag is still cleared.
                If reader.Read Then
                    ' Null columns fall back to defaults through Nothing: 0 for numbers, False for
                    ' the flag, empty for the description.
                    If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then Me.CdPessoaUsuaria = reader("Cd_PessoaUsuaria") Else Me.CdPessoaUsuaria = Nothing
                    If reader("Ds_LacreMDFe") IsNot DBNull.Value Then Me.DsLacreMDFe = reader("Ds_LacreMDFe") Else Me.DsLacreMDFe = String.Empty
                    If reader("Ic_Sincronizado") IsNot DBNull.Value Then Me.IcSincronizado = reader("Ic_Sincronizado") Else Me.IcSincronizado = Nothing
                    If reader("No_MDFe") IsNot DBNull.Value Then Me.NoMDFe = reader("No_MDFe") Else Me.NoMDFe = Nothing
                    If reader("No_CheckSum") IsNot DBNull.Value Then Me.NoCheckSum = reader("No_CheckSum") Else Me.NoCheckSum = 0

                End If

                Me._icFoiAtualizado = False
            End With

        Catch ex As Exception
            Throw ex
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' Outside Incluir and Alterar the DAL existence check picks the path, and _validar
            ' then skips the checksum test since NoEdicaoObjeto is not Alterar.
            If Me._noEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                Me._incluir()

            ElseIf Me._noEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                Me._alterar()

            Else 'Na edição padrão sem definição, caso já exista, é alterado
                Dim dal As ILacresMDFeDAL = FabricaDeDados.FabricarLacresMDFeDAL
                If dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.DsLacreMDFe, Me.NoMDFe) Then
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
            Dim dal As ILacresMDFeDAL = FabricaDeDados.FabricarLacresMDFeDAL

            ' No identifier is generated and _validar does not check the key values, so they must
            ' already be set by the caller.
            Me._validar()

            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            Me._validar()

            Dim dal As ILacresMDFeDAL = FabricaDeDados.FabricarLacresMDFeDAL

            ' Writes only when the stored row differs from this object.
            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As ILacresMDFeDAL = FabricaDeDados.FabricarLacresMDFeDAL
            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.DsLacreMDFe, Me.NoMDFe)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reloads a copy by the three key values; with no matching row the clone keeps its copied
    ''' values and compares equal, so no update is sent. IcSincronizado is the only compared field
    ''' not passed to the lookup, and NoCheckSum is not compared.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim LacresMDFeBO As LacresMDFeBO = Me._clonarObjeto
        LacresMDFeBO._consultar()
        Return Not (Me._objetoEIgual(LacresMDFeBO))
    End Function

    ''' <summary>
    ''' The clone shares this BancoDeDados and receives the four data fields, leaving NoCheckSum and
    ''' edit mode at defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As LacresMDFeBO
        Dim _clone As New LacresMDFeBO(Me.BDados)

        With _clone
            .CdPessoaUsuaria = Me._cdPessoaUsuaria
            .DsLacreMDFe = Me._dsLacreMDFe
            .IcSincronizado = Me._icSincronizado
            .NoMDFe = Me._noMDFe

        End With

        Return _clone
    End Function

    Friend Function _objetoEIgual(ByVal LacresMDFeBO As LacresMDFeBO) As Boolean
        With LacresMDFeBO
            If .CdPessoaUsuaria <> Me._cdPessoaUsuaria Then Return False
            If .DsLacreMDFe <> Me._dsLacreMDFe Then Return False
            If .IcSincronizado <> Me._icSincronizado Then Return False
            If .NoMDFe <> Me._noMDFe Then Return False

            Return True
        End With
    End Function

#End Region

#Region "Métodos Privados"
    Private Function _consultarIdentificadorLacresMDFe(ByRef dal As ILacresMDFeDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' The checksum comparison is the only rule, so the exception is raised only for an Alterar
    ''' edit whose loaded NoCheckSum differs from the stored one; synchronizing objects skip it
    ''' entirely.
    ''' </summary>
    Private Sub _validar()
        Dim dal As ILacresMDFeDAL = FabricaDeDados.FabricarLacresMDFeDAL
        Dim exceptionList As New List(Of ExceptionValidacaoVO)()

        Dim existeErro As Boolean = False

        If Me.IcSincronizando Then Return

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar AndAlso dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.DsLacreMDFe, Me.NoMDFe) <> Me.NoCheckSum Then
            exceptionList.Add(New ExceptionValidacaoVO("CdLacresMDFe", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
            existeErro = True
        End If

        If existeErro Then
            ' The message identifies the record by NoMDFe alone.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.NoMDFe.ToString), Nothing, exceptionList)
        End If

    End Sub


#End Region

End Class
