' Holds one printer parameter row, keyed by user person code, series, computer name and print
' type, and moves it between memory and the database through the DAL that FabricaDeDados builds.
' The data setters raise a change flag only when a value really differs, and _consultar loads a
' row through those setters and then clears the flag. _salvar picks insert or update from
' NoEdicaoObjeto, or else from whether the key already exists. Both paths run _validar first, and
' an update is written only when a fresh copy read from the database differs from this object.
' NoCheckSum, taken when the row is loaded, is compared with the stored value in Alterar mode so
' that a row changed since it was read is refused.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class ParametroImpressoraBO

#Region "Atributos"

    Private _conexao As DbConnection
    Private _cdPessoaUsuaria As Integer
    Private _dsPortaOuIP As String
    Private _dsSerie As String
    Private _icSincronizado As Boolean
    Private _nmComputador As String
    Private _noBDFezAtualizacao As Integer
    Private _noModeloImpressora As Integer
    Private _noTipoImpresso As Char
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Starts as False. Only the data setters raise it and only _consultar lowers it, so
    ''' FoiAtualizado reports edits made since the last load.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

#End Region

#Region "Construtores"
    ''' <summary>
    ''' The BancoDeDados given here is passed to every DAL call and to clones; DefinirBDados can
    ''' replace it later.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    Public Property CdPessoaUsuaria As Integer
        Get
            Return (_cdPessoaUsuaria)
        End Get
        Set(value As Integer)
            ' Each data setter assigns and raises the change flag only on a real difference, so
            ' setting 5 on a field that already holds 5 leaves FoiAtualizado as it was.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsPortaOuIP As String
        Get
            Return (_dsPortaOuIP)
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so replacing
            ' Nothing with String.Empty does not mark the object as changed.
            If _dsPortaOuIP <> value Then
                _dsPortaOuIP = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsSerie As String
        Get
            Return (_dsSerie)
        End Get
        Set(value As String)
            If _dsSerie <> value Then
                _dsSerie = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return (_icSincronizado)
        End Get
        Set(value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmComputador As String
        Get
            Return (_nmComputador)
        End Get
        Set(value As String)
            If _nmComputador <> value Then
                _nmComputador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBDFezAtualizacao As Integer
        Get
            Return (_noBDFezAtualizacao)
        End Get
        Set(value As Integer)
            If _noBDFezAtualizacao <> value Then
                _noBDFezAtualizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoModeloImpressora As Integer
        Get
            Return (_noModeloImpressora)
        End Get
        Set(value As Integer)
            If _noModeloImpressora <> value Then
                _noModeloImpressora = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoImpresso As Char
        Get
            Return (_noTipoImpresso)
        End Get
        Set(value As Char)
            If _noTipoImpresso <> value Then
                _noTipoImpresso = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum As Integer
        Get
            Return (_noCheckSum)
        End Get
        Set(value As Integer)
            ' Checksum, edit mode and sync flag are bookkeeping rather than row data, so their
            ' setters never raise the change flag.
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return (_noEdicaoObjeto)
        End Get
        Set(value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return (_icSincronizando)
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

#End Region

#Region "Metodos Publicos"

    ''' <summary>
    ''' Writes the fields directly instead of through the setters, so the change flag keeps its
    ''' current value; NoEdicaoObjeto and IcSincronizando are not reset.
    ''' </summary>
    Public Sub Limpar()

        _cdPessoaUsuaria = Nothing
        _dsPortaOuIP = String.Empty
        _dsSerie = String.Empty
        _icSincronizado = Nothing
        _nmComputador = String.Empty
        ' -1 marks this field as empty, matching what _consultar stores for a null column, while
        ' the other numeric fields fall back to zero.
        _noBDFezAtualizacao = -1
        _noModeloImpressora = Nothing
        _noTipoImpresso = CChar(String.Empty)
        _noCheckSum = Nothing

    End Sub

    ''' <summary>
    ''' True after any data setter changed a value since construction or the last _consultar; Limpar
    ''' does not touch it.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function


    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub


#End Region

#Region "Metodos Privados"

    Friend Sub _consultar()

        ' Every key part must be filled: a zero user code, an empty series or computer name, or a
        ' Nothing print type each raises the error before any database access.
        If Not (CdPessoaUsuaria <> Nothing AndAlso DsSerie <> String.Empty AndAlso NmComputador <> String.Empty) OrElse NoTipoImpresso = Nothing Then
            Throw New Exception("Erro na consulta da ParametroImpressora, não foi informado o código para pesquisa")
        End If

        Dim dal As IParametroImpressoraDAL = FabricaDeDados.FabricarParametroImpressoraDAL
        Dim dr As DbDataReader = Nothing

        Try
            ' The key values sent here are overwritten below by the row's own values.
            dr = dal._consultar(BDados, CdPessoaUsuaria, DsSerie, NmComputador, NoTipoImpresso)

            ' Only the first row is read. If none matches, every field keeps its previous value,
            ' but the change flag is still cleared below.
            If dr.Read Then

                ' Each column goes through its property setter, and a null column becomes the same
                ' empty value Limpar uses for that field.
                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = Nothing
                End If

                If dr("Ds_PortaOuIP") IsNot DBNull.Value Then
                    DsPortaOuIP = dr("Ds_PortaOuIP")
                Else
                    DsPortaOuIP = String.Empty
                End If

                If dr("Ds_Serie") IsNot DBNull.Value Then
                    DsSerie = dr("Ds_Serie")
                Else
                    DsSerie = String.Empty
                End If

                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = dr("Ic_Sincronizado")
                Else
                    IcSincronizado = Nothing
                End If

                If dr("Nm_Computador") IsNot DBNull.Value Then
                    NmComputador = dr("Nm_Computador")
                Else
                    NmComputador = String.Empty
                End If

                If dr("No_BDFezAtualizacao") IsNot DBNull.Value Then
                    NoBDFezAtualizacao = dr("No_BDFezAtualizacao")
                Else
                    NoBDFezAtualizacao = -1
                End If

                If dr("No_ModeloImpressora") IsNot DBNull.Value Then
                    NoModeloImpressora = dr("No_ModeloImpressora")
                Else
                    NoModeloImpressora = Nothing
                End If

                If dr("No_TipoImpresso") IsNot DBNull.Value Then
                    NoTipoImpresso = dr("No_TipoImpresso")
                Else
                    NoTipoImpresso = CChar(String.Empty)
                End If

                If dr("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = dr("No_CheckSum")
                Else
                    NoCheckSum = Nothing
                End If

            End If

            ' Loading through the setters raised the change flag, so it is cleared here to mark
            ' the object as matching the database.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex

        Finally
            ' Runs on success and on failure, so this method never leaves the reader open.
            If Not dr Is Nothing Then dr.Close()
        End Try
    End Sub

    Friend Sub _salvar()

        Try

            ' An explicit mode decides. Any other mode asks the DAL whether a row with the current
            ' key exists, then updates it or inserts a new one.
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then

                _incluir()

            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then

                _alterar()

            Else
                Dim dal As IParametroImpressoraDAL = FabricaDeDados.FabricarParametroImpressoraDAL

                If dal._existe(BDados, CdPessoaUsuaria, DsSerie, NmComputador, NoTipoImpresso) Then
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

            Dim dal As IParametroImpressoraDAL = FabricaDeDados.FabricarParametroImpressoraDAL

            ' Validation runs before the insert, so a validation error leaves the database
            ' untouched.
            _validar()

            dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Function _alterar()

        Try

            ' The checksum test inside _validar needs Alterar mode. When _salvar gets here through
            ' its existence check the mode is not Alterar, so only the field comparison below
            ' decides whether to write.
            _validar()
            Dim dal As IParametroImpressoraDAL = FabricaDeDados.FabricarParametroImpressoraDAL

            ' Skips the database write when the stored row already holds the same values.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Sub _excluir()

        Try
            Dim dal As IParametroImpressoraDAL = FabricaDeDados.FabricarParametroImpressoraDAL

            ' Deletion uses only the four key fields; no validation or checksum test runs first.
            dal._excluir(BDados, CdPessoaUsuaria, DsSerie, NmComputador, NoTipoImpresso)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Builds a copy holding the current key, reloads it from the database and compares. If only
    ''' DsPortaOuIP was edited, the reloaded copy carries the stored port, the comparison returns
    ''' False, and this returns True. If no row matches, the copy keeps the current values and this
    ''' returns False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        Dim boOriginal As ParametroImpressoraBO = _clonarObjeto()
        boOriginal._consultar()

        Return Not _objetoEIgual(boOriginal)

    End Function

    Friend Function _clonarObjeto() As ParametroImpressoraBO

        ' The copy shares the same BancoDeDados and gets only data fields; its NoCheckSum, edit
        ' mode and sync flag stay at their defaults.
        Dim boClone As New ParametroImpressoraBO(BDados)
        With boClone
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsPortaOuIP = Me.DsPortaOuIP
            .DsSerie = Me.DsSerie
            .IcSincronizado = Me.IcSincronizado
            .NmComputador = Me.NmComputador
            .NoBDFezAtualizacao = Me.NoBDFezAtualizacao
            .NoModeloImpressora = Me.NoModeloImpressora
            .NoTipoImpresso = Me.NoTipoImpresso
        End With

        Return boClone

    End Function

    ''' <summary>
    ''' NoBDFezAtualizacao and NoCheckSum are not compared, so a change limited to them never makes
    ''' _registroFoiAlterado report a difference.
    ''' </summary>
    Friend Function _objetoEIgual(ParametroImpressoraBO As ParametroImpressoraBO) As Boolean

        With ParametroImpressoraBO
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .DsPortaOuIP <> DsPortaOuIP Then Return False
            If .DsSerie <> DsSerie Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .NmComputador <> NmComputador Then Return False
            If .NoModeloImpressora <> NoModeloImpressora Then Return False
            If .NoTipoImpresso <> NoTipoImpresso Then Return False
        End With

        Return True

    End Function

    Private Function _consultarIdentificadorParametroImpressora(ByRef dal As IParametroImpressoraDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()

        Dim dal As IParametroImpressoraDAL = FabricaDeDados.FabricarParametroImpressoraDAL
        Dim exVO As New List(Of ExceptionValidacaoVO)
        Dim erroValidacao As Boolean = Nothing

        ' While IcSincronizando is set, no check runs and nothing is thrown.
        If Me.IcSincronizando Then Exit Sub


        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then

            ' NoCheckSum was taken when the row was loaded, so a different value in the database
            ' means someone changed the row since then.
            Dim checksumBanco As Integer = dal._obterNoCheckSum(BDados, CdPessoaUsuaria, DsSerie, NmComputador, NoTipoImpresso)

            If checksumBanco <> Me.NoCheckSum Then
                exVO.Add(New ExceptionValidacaoVO("CdParametroImpressora", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erroValidacao = True
            End If

        End If


        ' Failures are gathered in exVO and travel together in one ErroValidacaoException whose
        ' message names the user code.
        If erroValidacao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString), Nothing, exVO)
        End If


    End Sub

#End Region

End Class
