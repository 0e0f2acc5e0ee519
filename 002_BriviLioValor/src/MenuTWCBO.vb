' Holds one MenuTWC record, identified by the pair CdMenuTWC and CdPessoaUsuaria, and reads or
' writes it through an IMenuTWCDAL that FabricaDeDados builds anew for each operation. Both key
' parts go to every keyed DAL call. _consultar loads the row and its NoCheckSum, which _validar
' compares with the stored value before an Alteracao update. _salvar chooses insert or update from
' NoEdicaoObjeto, and _alterar writes only when a fresh read of the same pair differs in one of
' the five data fields.
Imports BriviLio.Valor.Comum.Enumerador
Public Class MenuTWCBO
    Private _conexao As Data.Common.DbConnection
    Private _cdMenuTWC As Integer
Private _cdPessoaUsuaria As Integer
Private _dsCamposMenuTWC As String
Private _icAtivo As Boolean
Private _icSincronizado As Boolean
Private _noCheckSum As Integer
    ''' <summary>
    ''' Edit mode: chooses the branch in _salvar and turns on the checksum comparison in _validar
    ''' only for Alteracao.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' When True, _validar returns before any check.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag raised only when a data setter changes a value, and cleared after _consultar
    ''' loads.
    ''' </summary>
    Private _icFoiAtualizado As Boolean

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property CdMenuTWC As Integer
        Get
            Return _cdMenuTWC
        End Get
        Set(value As Integer)
            If (_cdMenuTWC <> value) Then
                _cdMenuTWC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If (_cdPessoaUsuaria <> value) Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsCamposMenuTWC As String
        Get
            Return _dsCamposMenuTWC
        End Get
        Set(value As String)
            ' Nothing and an empty string compare equal in VB, so this change does not raise the
            ' dirty flag.
            If (_dsCamposMenuTWC <> value) Then
                _dsCamposMenuTWC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcAtivo As Boolean
        Get
            Return _icAtivo
        End Get
        Set(value As Boolean)
            If (_icAtivo <> value) Then
                _icAtivo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If (_icSincronizado <> value) Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changes here do not mark the object dirty, and the value is not copied or compared; it only
    ''' carries the loaded version into _validar.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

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
    ''' Assigns fields directly, so the dirty flag stays as it was; numbers become 0, Booleans False
    ''' and the text empty.
    ''' </summary>
    Public Sub Limpar()
        _cdMenuTWC = Nothing
        _cdPessoaUsuaria = Nothing
        _dsCamposMenuTWC = String.Empty
        _icAtivo = Nothing
        _icSincronizado = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' Integers compared with Nothing are compared with 0, so both key parts must be nonzero;
        ' for example 5 and 0 throws here.
        If CdMenuTWC = Nothing OrElse CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da MenuTWC, não foi informado o código para pesquisa")
        End If
        Dim Dal As IMenuTWCDAL = FabricaDeDados.FabricarMenuTWCDAL()
        Dim reader As Data.Common.DbDataReader = Nothing

        Try
            ' Both key parts are passed, with -1 as the fixed third argument.
            reader = Dal._consultar(BDados, CdMenuTWC, CdPessoaUsuaria, -1)

            ' Only the first row is read; with none, the properties keep their values.
            If (reader.Read()) Then
                If (reader("Cd_MenuTWC") IsNot DBNull.Value) Then
                    CdMenuTWC = CInt(reader("Cd_MenuTWC"))
                Else
                    CdMenuTWC = Nothing
                End If

                If (reader("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                    CdPessoaUsuaria = CInt(reader("Cd_PessoaUsuaria"))
                Else
                    CdPessoaUsuaria = Nothing
                End If

                If (reader("Ds_CamposMenuTWC") IsNot DBNull.Value) Then
                    DsCamposMenuTWC = CStr(reader("Ds_CamposMenuTWC"))
                Else
                    DsCamposMenuTWC = String.Empty
                End If

                If (reader("Ic_Ativo") IsNot DBNull.Value) Then
                    IcAtivo = CBool(reader("Ic_Ativo"))
                Else
                    IcAtivo = Nothing
                End If

                If (reader("Ic_Sincronizado") IsNot DBNull.Value) Then
                    IcSincronizado = CBool(reader("Ic_Sincronizado"))
                Else
                    IcSincronizado = Nothing
                End If

                ' A null checksum becomes 0, the same value Nothing gives an Integer.
                If (reader("No_CheckSum") IsNot DBNull.Value) Then
                    NoCheckSum = CInt(reader("No_CheckSum"))
                Else
                    NoCheckSum = 0
                End If
            End If

            ' Cleared after the setters above, so a just-loaded object reports no change.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            If (reader IsNot Nothing) Then
                reader.Close()
            End If
        End Try
    End Sub
       
    ''' <summary>
    ''' Inclusao inserts and Alteracao updates; any other mode checks whether the key pair exists
    ''' and updates or inserts to match.
    ''' </summary>
    Friend Sub _salvar()

        Try
            If (NoEdicaoObjeto = TipoEdicao.Inclusao) Then
                Call _incluir()

            ElseIf (NoEdicaoObjeto = TipoEdicao.Alteracao) Then
                Call _alterar()

            Else
                Dim dal As IMenuTWCDAL = FabricaDeDados.FabricarMenuTWCDAL()

                If (dal._existe(BDados, CdMenuTWC, CdPessoaUsuaria)) Then
                    ' Here NoEdicaoObjeto is not Alteracao, so _validar inside _alterar skips the
                    ' checksum comparison.
                    Call _alterar()

                Else
                    Call _incluir()
                End If
            End If

        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try

            Dim dal As IMenuTWCDAL = FabricaDeDados.FabricarMenuTWCDAL()

            ' A failed validation throws before the DAL insert.
            Call _validar()

            dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex

        End Try
    End Function
    Friend Function _alterar()
        Try

            Call _validar()

            Dim dal As IMenuTWCDAL = FabricaDeDados.FabricarMenuTWCDAL()

            ' Reached only after validation passes, so an outdated checksum throws even when no
            ' field differs.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex

        End Try
    End Function

   
    Friend Sub _excluir()
        Try

            Dim dal As IMenuTWCDAL = FabricaDeDados.FabricarMenuTWCDAL()

            ' Deletes by the key pair with no validation or checksum check.
            dal._excluir(BDados, CdMenuTWC, CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

 
    ''' <summary>
    ''' Copies this object, reloads the copy by the same key pair and compares the two; both key
    ''' parts must be nonzero, or the copy's _consultar throws. A missing row leaves the copy equal,
    ''' so no update is sent.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim voOld As MenuTWCBO

        voOld = Me._clonarObjeto()
        voOld._consultar()

        Return Not Me._objetoEIgual(voOld)
    End Function

    ''' <summary>
    ''' Copies the five data fields onto a new object sharing the same BancoDeDados; NoCheckSum,
    ''' NoEdicaoObjeto and IcSincronizando are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As MenuTWCBO
        Dim dst As MenuTWCBO

        dst = New MenuTWCBO(BDados)

        With dst
            .CdMenuTWC = Me.CdMenuTWC
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsCamposMenuTWC = Me.DsCamposMenuTWC
            .IcAtivo = Me.IcAtivo
            .IcSincronizado = Me.IcSincronizado
        End With

        Return dst
    End Function

    ''' <summary>
    ''' Stops at the first difference among the two key parts, DsCamposMenuTWC, IcAtivo and
    ''' IcSincronizado.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal MenuTWCBO As MenuTWCBO) As Boolean
        With MenuTWCBO
            If (.CdMenuTWC <> Me.CdMenuTWC) Then
                Return False

            ElseIf (.CdPessoaUsuaria <> Me.CdPessoaUsuaria) Then
                Return False

            ElseIf (.DsCamposMenuTWC <> Me.DsCamposMenuTWC) Then
                Return False

            ElseIf (.IcAtivo <> Me.IcAtivo) Then
                Return False

            ElseIf (.IcSincronizado <> Me.IcSincronizado) Then
                Return False

            Else
                Return True
            End If
        End With
    End Function

    ''' <summary>
    ''' Only the database handle is passed, so this object's fields do not affect the result.
    ''' </summary>
    Private Function _consultarIdentificadorMenuTWC(ByRef dal As IMenuTWCDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        Dim Dal As IMenuTWCDAL = FabricaDeDados.FabricarMenuTWCDAL()
        Dim exceptionValidacao As New List(Of ExceptionValidacaoVO)
        Dim icErrou As Boolean

        icErrou = False

        If (Me.IcSincronizando) Then
            Exit Sub
        End If

        If Me.NoEdicaoObjeto = TipoEdicao.Alteracao Then
            Dim noCheckSum As Integer

            ' The stored checksum is looked up by the same key pair.
            noCheckSum = Dal._obterNoCheckSum(BDados, CdMenuTWC, CdPessoaUsuaria)

            ' Example: if this object was loaded with checksum 3 and the row now holds 4, one
            ' validation entry is added and the save is refused until the record is read again.
            If (noCheckSum <> Me.NoCheckSum) Then
                exceptionValidacao.Add(New ExceptionValidacaoVO("CdMenuTWC", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErrou = True
            End If
        End If

        If icErrou Then
            ' Only CdMenuTWC appears in the message, for example "Erro na validação da 9";
            ' CdPessoaUsuaria is left out.
            Dim Msg = String.Format("Erro na validação da {0}", CdMenuTWC.ToString())

            Throw New ErroValidacaoException(Msg, Nothing, exceptionValidacao)
        End If
    End Sub
 
End Class
