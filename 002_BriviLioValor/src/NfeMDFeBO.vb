' Holds one row that links an NF-e key to an MDF-e number for a user, and loads, inserts, updates
' or deletes that row through a DAL built by FabricaDeDados. The business property setters raise a
' change flag, and loading a row clears it again. _salvar chooses insert or update from
' NoEdicaoObjeto, or asks the DAL whether the key exists. Before an update, _validar compares
' NoCheckSum with the stored value, and _registroFoiAlterado reloads a clone so the write is
' skipped when the compared fields match. Every DAL call and every clone uses the BancoDeDados
' held in _BDados.
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Transactions


Public Class NfeMDFeBO

#Region "Atributos"

    Private _conexao As Common.DbConnection
    Private _cdPessoaUsuaria As Int32
    Private _dsChaveNFe As String
    Private _noMDFe As Integer
    Private _vlNFe As Decimal
    Private _cdCidadeDescarga As Int32
    Private _cdCidadeIBGEDescarga As Int32
    Private _nmCidadeDescarga As String
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Set to True by the business property setters when a value actually changes, and reset to
    ''' False at the end of _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#End Region

#Region "Construtor"

    ''' <summary>
    ''' Only stores the reference, so clones and DAL calls share the same BancoDeDados as the
    ''' caller.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"
    Public Property CdPessoaUsuaria As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Int32)
            ' The change flag is raised only when the new value differs, so assigning the current
            ' value again leaves FoiAtualizado unchanged.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsChaveNFe As String
        Get
            Return _dsChaveNFe
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so changing one to
            ' the other does not raise the change flag.
            If _dsChaveNFe <> value Then
                _dsChaveNFe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoMDFe As Integer
        Get
            Return _noMDFe
        End Get
        Set(value As Integer)
            If _noMDFe <> value Then
                _noMDFe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlNFe As Decimal
        Get
            Return _vlNFe
        End Get
        Set(value As Decimal)
            If _vlNFe <> value Then
                _vlNFe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCidadeDescarga As Int32
        Get
            Return _cdCidadeDescarga
        End Get
        Set(value As Int32)
            If _cdCidadeDescarga <> value Then
                _cdCidadeDescarga = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCidadeIBGEDescarga As Int32
        Get
            Return _cdCidadeIBGEDescarga
        End Get
        Set(value As Int32)
            If _cdCidadeIBGEDescarga <> value Then
                _cdCidadeIBGEDescarga = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmCidadeDescarga As String
        Get
            Return _nmCidadeDescarga
        End Get
        Set(value As String)
            If _nmCidadeDescarga <> value Then
                _nmCidadeDescarga = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This setter and the next two do not raise the change flag, because these values are state
    ''' for loading, validation and sync, not row data.
    ''' </summary>
    Public Property NoCheckSum As Int32
        Get
            Return _noCheckSum
        End Get
        Set(value As Int32)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' When True, _validar returns at once and skips the checksum check.
    ''' </summary>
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

#End Region

#Region "Public"
    ''' <summary>
    ''' Writes the backing fields directly, so the change flag is not touched, and NoEdicaoObjeto,
    ''' IcSincronizando and BDados keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = 0
        _dsChaveNFe = String.Empty
        _noMDFe = 0
        _vlNFe = 0
        _cdCidadeDescarga = 0
        _nmCidadeDescarga = String.Empty
        _cdCidadeIBGEDescarga = 0
        _noCheckSum = 0
    End Sub
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Later DAL calls use the new database object, and so do clones made after this call.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Friend"

    Friend Sub _consultar()

        ' All three key parts are required; a zero user, a zero MDF-e number or an empty or
        ' Nothing key raises this error before any database access.
        If CdPessoaUsuaria = 0 OrElse DsChaveNFe = String.Empty OrElse NoMDFe = 0 Then
            Throw New Exception("Erro na consulta da NfeMDFe, não foi informado o código para pesquisa")
        End If

        Dim dal As INfeMDFeDAL = FabricaDeDados.FabricarNfeMDFeDAL
        Dim dtReader As Common.DbDataReader = Nothing
        Try

            dtReader = dal._consultar(BDados, CdPessoaUsuaria, DsChaveNFe, NoMDFe)

            ' Only the first row is read; if there is no row, the properties keep their current
            ' values and no error is raised.
            If dtReader.Read Then

                ' Each column is assigned through its property, which raises the change flag; a
                ' NULL column maps to 0 or an empty string.
                If dtReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = dtReader("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = 0
                End If

                If dtReader("Ds_ChaveNFe") IsNot DBNull.Value Then
                    Me.DsChaveNFe = dtReader("Ds_ChaveNFe")
                Else
                    Me.DsChaveNFe = string.Empty
                End If

                If dtReader("No_MDFe") IsNot DBNull.Value Then
                    Me.NoMDFe = dtReader("No_MDFe")
                Else
                    Me.NoMDFe = 0
                End If

                If dtReader("Vl_NFe") IsNot DBNull.Value Then
                    Me.VlNFe = dtReader("Vl_NFe")
                Else
                    Me.VlNFe = 0.00    
                End If

                If dtReader("Cd_CidadeDescarga") IsNot DBNull.Value Then
                    Me.CdCidadeDescarga = dtReader("Cd_CidadeDescarga")
                Else
                    Me.CdCidadeDescarga = 0
                End If

                If dtReader("Cd_CidadeIBGEDescarga") IsNot DBNull.Value Then
                    Me.CdCidadeIBGEDescarga = dtReader("Cd_CidadeIBGEDescarga")
                Else
                    Me.CdCidadeIBGEDescarga = 0
                End If

                If dtReader("Nm_CidadeDescarga") IsNot DBNull.Value Then
                    Me.NmCidadeDescarga = dtReader("Nm_CidadeDescarga")
                Else
                    Me.NmCidadeDescarga = String.Empty
                End If

                If dtReader("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = dtReader("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If

            End If
            ' Cleared after loading so the loaded values count as unmodified; this also runs when
            ' no row was found.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error, so the reader is closed even when a column read
            ' throws.
            If dtReader Is Nothing = False Then
                dtReader.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' For example, when NoEdicaoObjeto is neither Incluir nor Alterar, the DAL existence
            ' check decides, and _alterar then runs without the checksum check, because _validar
            ' applies it only for Alterar.
            If NoEdicaoObjeto = TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim dal As INfeMDFeDAL = FabricaDeDados.FabricarNfeMDFeDAL()
                If dal._existe(BDados, CdPessoaUsuaria, DsChaveNFe, NoMDFe) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Validation runs before the insert; for Incluir, _validar performs no checksum comparison.
    ''' </summary>
    Friend Function _incluir() As Int32
       
        Try
            Dim dal As INfeMDFeDAL = FabricaDeDados.FabricarNfeMDFeDAL()
            _validar()
            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' _validar may throw on a stale checksum; the update is sent only when the stored row differs
    ''' in one of the compared fields.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim dal As INfeMDFeDAL = FabricaDeDados.FabricarNfeMDFeDAL()
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As INfeMDFeDAL = FabricaDeDados.FabricarNfeMDFeDAL()
            dal._excluir(BDados, CdPessoaUsuaria, DsChaveNFe, NoMDFe)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' A clone is reloaded from the database and compared with this object; if no row exists, the
    ''' clone keeps its copied values, the two compare equal, and no update is sent.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objBD As NfeMDFeBO = _clonarObjeto()
        objBD._consultar()
        Return (Not _objetoEIgual(objBD))
    End Function

    ''' <summary>
    ''' Copies only the three key parts plus VlNFe and CdCidadeDescarga, which are the fields
    ''' _objetoEIgual compares; the clone uses the same BDados.
    ''' </summary>
    Friend Function _clonarObjeto() As NfeMDFeBO

        Dim objCNS As New NfeMDFeBO(BDados)
        With objCNS
            .CdPessoaUsuaria = CdPessoaUsuaria
            .DsChaveNFe = DsChaveNFe
            .NoMDFe = NoMDFe
            .VlNFe = VlNFe
            .CdCidadeDescarga = CdCidadeDescarga
        End With

        Return objCNS

    End Function

    ''' <summary>
    ''' Only five fields are compared, so if only NmCidadeDescarga or CdCidadeIBGEDescarga changed,
    ''' the objects compare equal and _alterar skips the write.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal NfeMDFeBO As NfeMDFeBO) As Boolean

        With NfeMDFeBO

            If .CdPessoaUsuaria <> CdPessoaUsuaria Then
                Return False
            ElseIf .DsChaveNFe <> DsChaveNFe Then
                Return False
            ElseIf .NoMDFe <> NoMDFe Then
                Return False
            ElseIf .VlNFe <> VlNFe Then
                Return False
            ElseIf .CdCidadeDescarga <> CdCidadeDescarga Then
                Return False
            Else
                Return True
            End If

        End With

    End Function

#End Region

#Region "Private"

    ''' <summary>
    ''' Passes only the current database object, so the identifier the DAL returns does not depend
    ''' on this object's key.
    ''' </summary>
    Private Function _consultarIdentificadorNfeMDFe(ByRef dal As INfeMDFeDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim dal As INfeMDFeDAL = FabricaDeDados.FabricarNfeMDFeDAL()
        ' Errors are collected in a list and thrown together as one ErroValidacaoException.
        Dim excecoes As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False

        If IcSincronizando Then
            Return
        End If

        If NoEdicaoObjeto = TipoEdicao.Alterar Then
            ' The stored checksum for the same three-part key is compared with the one loaded by
            ' _consultar; for example, loaded 7 and stored 8 means the row changed after it was
            ' read.
            Dim noCheckSumBanco As Integer = dal._obterNoCheckSum(BDados, CdPessoaUsuaria, DsChaveNFe, NoMDFe)
            If noCheckSumBanco <> NoCheckSum Then
                excecoes.Add(New ExceptionValidacaoVO("CdNfeMDFe",
                                                                    "Esta alteração não é permitido pois o registro esta desatualizado " & Chr(39) & "Obtenha uma nova pesquisa antes de alteralo" & Chr(39)))
                icErro = True
            End If
        End If

        If icErro Then
            ' The message includes the MDF-e number, and the collected entries are attached to the
            ' exception.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", NoMDFe.ToString()), Nothing, excecoes)
        End If
    End Sub

#End Region

End Class
