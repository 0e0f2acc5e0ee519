' Holds one row of a deleted-records table in memory and moves it to and from the database through
' the DAL that FabricaDeDados builds for this type. The data setters mark the object changed only
' when a value really differs, and _consultar clears that mark after loading. _salvar picks insert
' or update from NoEdicaoObjeto, or asks the DAL whether the row exists when the mode is neither.
' Updates run _validar first, then compare against a fresh read so that the DAL write happens only
' when a compared field differs.
Imports System.Data.Common

Public Class RegistroExcluidoBO

#Region "Atributos"

    Private _dsCd As String
    Private _dtExclusaoRegistro As Date
    Private _nmTabela As String
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Database context passed to every DAL call and to copies made by _clonarObjeto; DefinirBDados
    ''' can replace it after construction.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by the DsCd, DtExclusaoRegistro and NmTabela setters, cleared at the end of
    ''' _consultar and read through FoiAtualizado; the NoCheckSum and mode setters never touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer


#End Region

#Region "Construtores"

    Friend Sub New(ByRef BDados As BancoDeDados)

        _BDados = BDados

    End Sub

#End Region

#Region "Propriedades publicas"

    Public Property DsCd() As String
        Get
            Return _dsCd
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so assigning an empty
            ' string to a new object leaves the change flag False.
            If _dsCd <> value Then
                _dsCd = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtExclusaoRegistro() As Date
        Get
            Return _dtExclusaoRegistro
        End Get
        Set(value As Date)
            If _dtExclusaoRegistro <> value Then
                _dtExclusaoRegistro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmTabela() As String
        Get
            Return _nmTabela
        End Get
        Set(value As String)
            If _nmTabela <> value Then
                _nmTabela = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Holds the checksum from the last _consultar; in Alterar mode _validar compares it with the
    ''' stored one, so it must come from a read made before the update.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property
    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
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
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Métodos públicos"

    ''' <summary>
    ''' Writes the fields directly instead of through the setters, so the change flag, the edit mode
    ''' and the database context keep their values.
    ''' </summary>
    Public Sub Limpar()
        _dsCd = String.Empty
        _dtExclusaoRegistro = Date.MinValue
        _nmTabela = String.Empty
        _noCheckSum = 0
    End Sub
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub


#End Region

#Region "Métodos internos"

    ''' <summary>
    ''' Calls dal._consultar(BDados) with no key argument, so the row returned depends on the DAL
    ''' and the context. Only the first row is read; with no row every field keeps its value. DBNull
    ''' becomes an empty default, and other values convert implicitly from Object.
    ''' </summary>
    Friend Sub _consultar()

        Dim dal As IRegistroExcluidoDAL = FabricaDeDados.FabricarRegistroExcluidoDAL
        Dim reader As DbDataReader = Nothing

        Try

            reader = dal._consultar(BDados)

            If reader.Read Then

                If reader.Item("Ds_Cd") IsNot DBNull.Value Then
                    DsCd = reader.Item("Ds_Cd")
                Else
                    DsCd = String.Empty
                End If

                If reader.Item("Dt_ExclusaoRegistro") IsNot DBNull.Value Then
                    DtExclusaoRegistro = reader.Item("Dt_ExclusaoRegistro")
                Else
                    DtExclusaoRegistro = Date.MinValue
                End If

                If reader.Item("Nm_Tabela") IsNot DBNull.Value Then
                    NmTabela = reader.Item("Nm_Tabela")
                Else
                    NmTabela = String.Empty
                End If

                If reader.Item("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = reader.Item("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If

            End If

            ' Cleared after loading because the setters above raised the flag while copying the
            ' row.
            _icFoiAtualizado = False

        Catch ex As Exception

            Throw ex

        Finally

            If reader IsNot Nothing Then
                reader.Close()
            End If

        End Try

    End Sub
    ''' <summary>
    ''' In a mode other than Incluir or Alterar, existence picks the path, and _validar then skips
    ''' the checksum test, which runs only in Alterar mode.
    ''' </summary>
    Friend Sub _salvar()

        Try

            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else

                Dim dal As IRegistroExcluidoDAL = FabricaDeDados.FabricarRegistroExcluidoDAL

                If dal._existe(BDados) Then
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

            Dim dal As IRegistroExcluidoDAL = FabricaDeDados.FabricarRegistroExcluidoDAL

            _validar()

            dal._incluir(BDados, Me)

        Catch ex As Exception

            Throw ex

        End Try

    End Function
    Friend Function _alterar()

        Try

            _validar()

            Dim dal As IRegistroExcluidoDAL = FabricaDeDados.FabricarRegistroExcluidoDAL

            ' No DAL write when the fresh read matches; for example, setting NmTabela to the value
            ' already stored sends nothing.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If

        Catch ex As Exception

            Throw ex

        End Try

    End Function
    Friend Sub _excluir()

        Try

            Dim dal As IRegistroExcluidoDAL = FabricaDeDados.FabricarRegistroExcluidoDAL

            dal._excluir(BDados)

        Catch ex As Exception

            Throw ex

        End Try

    End Sub
    ''' <summary>
    ''' Copies this object, reloads the copy from the database and compares the two. If the read
    ''' finds no row, the copy keeps the copied values, the result is False and no update is sent.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objCopia As RegistroExcluidoBO = _clonarObjeto()
        objCopia._consultar()
        Return Not _objetoEIgual(objCopia)
    End Function
    ''' <summary>
    ''' Copies only the three compared fields into a new object on the same context; NoCheckSum and
    ''' NoEdicaoObjeto stay at their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As RegistroExcluidoBO

        _clonarObjeto = New RegistroExcluidoBO(BDados)

        With _clonarObjeto

            .DsCd = Me.DsCd
            .DtExclusaoRegistro = Me.DtExclusaoRegistro
            .NmTabela = Me.NmTabela

        End With

    End Function
    Friend Function _objetoEIgual(RegistroExcluidoBO As RegistroExcluidoBO) As Boolean

        With RegistroExcluidoBO

            If .DsCd <> Me.DsCd Then
                Return False
            End If
            If .DtExclusaoRegistro <> Me.DtExclusaoRegistro Then
                Return False
            End If
            If .NmTabela <> Me.NmTabela Then
                Return False
            End If

        End With

        Return True

    End Function

#End Region

#Region "Métodos privados"

    Private Function _consultarIdentificadorRegistroExcluido(ByRef dal As IRegistroExcluidoDAL) As Integer

        Return dal._consultarIdentificador(BDados)

    End Function
    ''' <summary>
    ''' Skips every check while IcSincronizando is True. In Alterar mode, if NoCheckSum holds 5 and
    ''' _obterNoCheckSum returns 6, it adds one error and throws ErroValidacaoException with DsCd in
    ''' the message, before any DAL write.
    ''' </summary>
    Private Sub _validar()

        Dim dal As IRegistroExcluidoDAL = FabricaDeDados.FabricarRegistroExcluidoDAL

        Dim listErros As New List(Of ExceptionValidacaoVO)
        Dim icErroValidacao As Boolean = False

        If IcSincronizando Then
            Return
        End If

        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then

            If dal._obterNoCheckSum(BDados) <> NoCheckSum Then
                listErros.Add(New ExceptionValidacaoVO("CdRegistroExcluido", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErroValidacao = True
            End If

        End If

        If icErroValidacao Then

            Throw New ErroValidacaoException(String.Format("Erro na validação da Registro Excluido {0}", DsCd), Nothing, listErros)

        End If

    End Sub

#End Region

End Class
