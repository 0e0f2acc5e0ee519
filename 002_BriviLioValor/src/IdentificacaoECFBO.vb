''' <summary>
''' Represents one fiscal printer identification record, keyed by brand code, model code and version
''' code, and carries four descriptive texts. It loads that record through the DAL from
''' FabricaDeDados and saves it back by inserting, updating or deleting. Each data property setter
''' raises a change flag, and _consultar clears it after a load. _salvar picks insert or update from
''' NoEdicaoObjeto, and every write path calls _validar first. An update reaches the DAL only when a
''' clone reloaded from the database differs from this object. The descriptive fields are compared
''' and copied, but they are not validated.
''' </summary>
Public Class IdentificacaoECFBO

#Region "Propriedades Privadas"
    Private _cdMarcaECF As Integer
    Private _cdModelo As Integer
    Private _cdVersao As Integer
    Private _dsMarcaECF As String
    Private _dsModeloECF As String
    Private _dsTipoECF As String
    Private _dsVersaoSoftwareBasicoECF As String
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Filled from No_CheckSum by _consultar. Before an update, _validar checks it against the
    ''' stored value to refuse writes based on an outdated load.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses between insert, update or a lookup in _salvar, and enables the checksum check in
    ''' _validar only when set to Alterar.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar exits immediately, so neither the checksum nor the three required codes
    ''' are checked.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Set by the data property setters whenever a value really changes, and reset to False at the
    ''' end of _consultar. FoiAtualizado exposes it. The NoCheckSum, NoEdicaoObjeto and
    ''' IcSincronizando setters leave it alone.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer
#End Region

#Region "Construtores"
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Propriedades Publicas"
    Public Property CdMarcaECF() As Integer
        Get
            Return _cdMarcaECF
        End Get
        Set(ByVal value As Integer)
            ' Assigning the value already held returns early, so the change flag reflects only
            ' real edits.
            If _cdMarcaECF = value Then
                Exit Property
            End If

            _cdMarcaECF = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property CdModelo() As Integer
        Get
            Return _cdModelo
        End Get
        Set(ByVal value As Integer)
            If _cdModelo = value Then
                Exit Property
            End If

            _cdModelo = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property CdVersao() As Integer
        Get
            Return _cdVersao
        End Get
        Set(ByVal value As Integer)
            If _cdVersao = value Then
                Exit Property
            End If

            _cdVersao = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property DsMarcaECF() As String
        Get
            Return _dsMarcaECF
        End Get
        Set(ByVal value As String)
            ' With VB string comparison, Nothing and an empty string are equal here, so replacing
            ' one with the other is not counted as a change.
            If _dsMarcaECF = value Then
                Exit Property
            End If

            _dsMarcaECF = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property DsModeloECF() As String
        Get
            Return _dsModeloECF
        End Get
        Set(ByVal value As String)
            If _dsModeloECF = value Then
                Exit Property
            End If

            _dsModeloECF = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property DsTipoECF() As String
        Get
            Return _dsTipoECF
        End Get
        Set(ByVal value As String)
            If _dsTipoECF = value Then
                Exit Property
            End If

            _dsTipoECF = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property DsVersaoSoftwareBasicoECF() As String
        Get
            Return _dsVersaoSoftwareBasicoECF
        End Get
        Set(ByVal value As String)
            If _dsVersaoSoftwareBasicoECF = value Then
                Exit Property
            End If

            _dsVersaoSoftwareBasicoECF = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado = value Then
                Exit Property
            End If

            _icSincronizado = value
            _icFoiAtualizado = True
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

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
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
    ''' Writes to the fields directly instead of using the setters, so the change flag is left
    ''' exactly as it was and FoiAtualizado keeps its previous result.
    ''' </summary>
    Public Sub Limpar()
        _cdMarcaECF = 0
        _cdModelo = 0
        _cdVersao = 0
        _dsMarcaECF = String.Empty
        _dsModeloECF = String.Empty
        _dsTipoECF = String.Empty
        _dsVersaoSoftwareBasicoECF = String.Empty
        _icSincronizado = False
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

#End Region

#Region "Métodos Friend"

    ''' <summary>
    ''' Changes the database handle used by every later DAL call on this object and by any clone it
    ''' creates.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Reads the stored row for the brand, model and version codes into this object. If any of the
    ''' three is zero, it throws before the DAL is called.
    ''' </summary>
    Friend Sub _consultar()
        If CdMarcaECF = 0 OrElse CdModelo = 0 OrElse CdVersao = 0 Then
            Throw New Exception("Erro na consulta da IdentificacaoECF, não foi informado o código para pesquisa")
        End If

        Dim DAL As IIdentificacaoECFDAL = FabricaDeDados.FabricarIdentificacaoECFDAL()

        Dim resultado As Common.DbDataReader = Nothing

        Try
            resultado = DAL._consultar(BDados, CdMarcaECF, CdModelo, CdVersao)

            ' Only the first row is used. With no row, every property keeps its current value.
            If resultado.Read() Then
                If Not resultado("Cd_MarcaECF") Is DBNull.Value Then
                    CdMarcaECF = CInt(resultado("Cd_MarcaECF"))
                Else
                    ' Nothing assigned to an Integer property becomes 0, the same value the key
                    ' checks treat as not informed.
                    CdMarcaECF = Nothing
                End If

                If Not resultado("Cd_Modelo") Is DBNull.Value Then
                    CdModelo = CInt(resultado("Cd_Modelo"))
                Else
                    CdModelo = Nothing
                End If

                If Not resultado("Cd_Versao") Is DBNull.Value Then
                    CdVersao = CInt(resultado("Cd_Versao"))
                Else
                    CdVersao = Nothing
                End If

                If Not resultado("Ds_MarcaECF") Is DBNull.Value Then
                    DsMarcaECF = CStr(resultado("Ds_MarcaECF"))
                Else
                    DsMarcaECF = String.Empty
                End If

                If Not resultado("Ds_ModeloECF") Is DBNull.Value Then
                    DsModeloECF = CStr(resultado("Ds_ModeloECF"))
                Else
                    DsModeloECF = String.Empty
                End If

                If Not resultado("Ds_TipoECF") Is DBNull.Value Then
                    DsTipoECF = CStr(resultado("Ds_TipoECF"))
                Else
                    DsTipoECF = String.Empty
                End If

                If Not resultado("Ds_VersaoSoftwareBasicoECF") Is DBNull.Value Then
                    DsVersaoSoftwareBasicoECF = CStr(resultado("Ds_VersaoSoftwareBasicoECF"))
                Else
                    DsVersaoSoftwareBasicoECF = String.Empty
                End If

                If Not resultado("Ic_Sincronizado") Is DBNull.Value Then
                    IcSincronizado = CBool(resultado("Ic_Sincronizado"))
                Else
                    ' Nothing assigned to a Boolean property becomes False.
                    IcSincronizado = Nothing
                End If

                If Not resultado("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = CType(resultado("No_CheckSum"), Integer)
                Else
                    NoCheckSum = 0
                End If

            End If

            ' Filling the properties went through the setters and raised the change flag, so it is
            ' reset to mark the object as matching the database. This reset also happens when no
            ' row was returned.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Closing the reader in Finally releases it on both success and error.
            If resultado IsNot Nothing Then resultado.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Incluir always inserts and Alterar always updates. Any other mode asks the DAL whether the
    ''' key already exists and updates or inserts accordingly. Because that path leaves
    ''' NoEdicaoObjeto different from Alterar, the checksum comparison in _validar is skipped there.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                If FabricaDeDados.FabricarIdentificacaoECFDAL()._existe(BDados, CdMarcaECF, CdModelo, CdVersao) Then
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
    ''' _validar runs before the DAL insert, so a record missing any of the three codes throws and
    ''' is never handed to the DAL.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim DAL As IIdentificacaoECFDAL = FabricaDeDados.FabricarIdentificacaoECFDAL()

            _validar()

            DAL._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates first, then sends the update only when _registroFoiAlterado reports that the
    ''' stored row differs from the current values.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()

            Dim DAL As IIdentificacaoECFDAL = FabricaDeDados.FabricarIdentificacaoECFDAL()

            If _registroFoiAlterado() Then
                DAL._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Removes the record by the same three codes used for loading, without calling _validar.
    ''' </summary>
    Friend Sub _excluir()
        Try
            FabricaDeDados.FabricarIdentificacaoECFDAL()._excluir(BDados, CdMarcaECF, CdModelo, CdVersao)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Makes a clone that carries this object's key, reloads the clone from the database, and
    ''' compares the two. For example, if DsModeloECF was changed in memory, the reloaded clone
    ''' holds the stored text, _objetoEIgual returns False and this returns True. If no stored row
    ''' is found, the clone keeps the copied values and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim IdentificacaoECFBOOriginal As IdentificacaoECFBO = _clonarObjeto()
        IdentificacaoECFBOOriginal._consultar()

        Return Not Me._objetoEIgual(IdentificacaoECFBOOriginal)
    End Function

    ''' <summary>
    ''' Copies the three codes, four descriptions and IcSincronizado through the setters.
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied, and the clone uses the same
    ''' BDados as this object.
    ''' </summary>
    Friend Function _clonarObjeto() As IdentificacaoECFBO
        Dim IdentificacaoECFBONovo As New IdentificacaoECFBO(BDados)

        With IdentificacaoECFBONovo
            .CdMarcaECF = CdMarcaECF
            .CdModelo = CdModelo
            .CdVersao = CdVersao
            .DsMarcaECF = DsMarcaECF
            .DsModeloECF = DsModeloECF
            .DsTipoECF = DsTipoECF
            .DsVersaoSoftwareBasicoECF = DsVersaoSoftwareBasicoECF
            .IcSincronizado = IcSincronizado
        End With

        Return IdentificacaoECFBONovo
    End Function

    ''' <summary>
    ''' Checks all eight data fields in order and returns False at the first difference. NoCheckSum
    ''' is not compared.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal IdentificacaoECFBO As IdentificacaoECFBO) As Boolean

        With IdentificacaoECFBO
            If (.CdMarcaECF <> CdMarcaECF) Then
                Return False
            End If

            If (.CdModelo <> CdModelo) Then
                Return False
            End If

            If (.CdVersao <> CdVersao) Then
                Return False
            End If

            If (.DsMarcaECF <> DsMarcaECF) Then
                Return False
            End If

            If (.DsModeloECF <> DsModeloECF) Then
                Return False
            End If

            If (.DsTipoECF <> DsTipoECF) Then
                Return False
            End If

            If (.DsVersaoSoftwareBasicoECF <> DsVersaoSoftwareBasicoECF) Then
                Return False
            End If

            If (.IcSincronizado <> IcSincronizado) Then
                Return False
            End If

        End With

        Return True
    End Function

#End Region

#Region "Métodos Privados"

#Region "Regras de Negocio"
    Private Function _consultarIdentificadorIdentificacaoECF(ByRef dal As IIdentificacaoECFDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Accumulates each problem as an ExceptionValidacaoVO and throws once at the end with the full
    ''' list. The message embeds only CdMarcaECF, even when another field failed.
    ''' </summary>
    Private Sub _validar()
        Dim DAL As IIdentificacaoECFDAL = FabricaDeDados.FabricarIdentificacaoECFDAL()
        Dim listExceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = False
        Dim auxNoCheckSum As Integer

        If IcSincronizando Then
            Exit Sub
        End If

        ' The checksum read by _consultar must still match the stored one. For example, if 42 was
        ' loaded and the row now holds 43, the entry is added under CdMarcaECF and the update is
        ' refused.
        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            auxNoCheckSum = DAL._obterNoCheckSum(BDados, CdMarcaECF, CdModelo, CdVersao)

            If auxNoCheckSum <> NoCheckSum Then
                listExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdMarcaECF",
                                                                      "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If

        ' The three codes are checked separately so that each missing one produces its own entry,
        ' and a record missing all three yields three entries.
        If CdMarcaECF = 0 Then
            listExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdMarcaECF", "Obrigatório"))
            erro = True
        End If

        If CdModelo = 0 Then
            listExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdModelo", "Obrigatório"))
            erro = True
        End If

        If CdVersao = 0 Then
            listExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdVersao", "Obrigatório"))
            erro = True
        End If

        If erro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Identificação ECF {0}", CdMarcaECF.ToString), Nothing, listExceptionValidacaoVO)
        End If
    End Sub
#End Region

#End Region

End Class
