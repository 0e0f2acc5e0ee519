' Holds one backup configuration record in memory and moves it to and from storage through an
' IBackupsDAL obtained from FabricaDeDados. Tracked property setters raise _icFoiAtualizado, and
' _consultar loads a row by IdBackup and then clears that flag. _salvar picks _incluir or _alterar
' from NoEdicaoObjeto, or by asking the DAL whether IdBackup already exists. _alterar first checks
' NoCheckSum against the stored value through _validar, then reloads a clone to compare fields,
' and writes only when they differ. The BancoDeDados given to the constructor or to DefinirBDados
' is passed to every DAL call.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

Public Class BackupsBO

#Region "Declaração de variáveis internas"
    Private _conexao As DbConnection
    Private _dsCaminhoBackupEspelho1 As System.String
    Private _dsCaminhoBackupEspelho2 As System.String
    Private _dsCaminhoBackupLocal As System.String
    Private _dsCaminhoBackupNuvem As System.String
    Private _idBackup As System.Int32
    Private _idCliente As System.Int32
    Private _idDispositivo As System.Int32
    Private _nmBD As System.String
    Private _nmEstanciaBD As System.String
    Private _noPlanoDeBackup As System.Int32
    Private _nmDispositivo As System.String
    Private _dsSerie As System.String
    Private _nmApelido As System.String
    Private _noPortaHospedado As System.String
    ''' <summary>
    ''' Checksum loaded with the row; _validar compares it with the stored value to reject edits
    ''' made on stale data. Its setter does not mark the object as changed.
    ''' </summary>
    Private _noCheckSum As System.Int32
    ''' <summary>
    ''' Selects the save path in _salvar and, when set to Alterando, turns on the checksum check in
    ''' _validar.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
#End Region

#Region "Criação de atributos"
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Assigning Nothing to a Boolean gives False, so a new object reports no changes until a
    ''' tracked setter writes a different value.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
#End Region

#Region "Construtor"
    ''' <summary>
    ''' Keeps the BancoDeDados reference; every DAL call made by this object passes it through
    ''' BDados.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Propriedades"

    Public Property DsCaminhoBackupEspelho1() As System.String
        Get
            Return _dsCaminhoBackupEspelho1
        End Get
        Set(value As System.String)
            ' VB string comparison treats Nothing and an empty string as equal, so setting "" over
            ' Nothing does not mark the object as changed. The tracked setters below follow the
            ' same pattern: they write and flag only on a real difference.
            If _dsCaminhoBackupEspelho1 <> value Then
                _dsCaminhoBackupEspelho1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsCaminhoBackupEspelho2() As System.String
        Get
            Return _dsCaminhoBackupEspelho2
        End Get
        Set(value As System.String)
            If _dsCaminhoBackupEspelho2 <> value Then
                _dsCaminhoBackupEspelho2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsCaminhoBackupLocal() As System.String
        Get
            Return _dsCaminhoBackupLocal
        End Get
        Set(value As System.String)
            If _dsCaminhoBackupLocal <> value Then
                _dsCaminhoBackupLocal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsCaminhoBackupNuvem() As System.String
        Get
            Return _dsCaminhoBackupNuvem
        End Get
        Set(value As System.String)
            If _dsCaminhoBackupNuvem <> value Then
                _dsCaminhoBackupNuvem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdBackup() As System.Int32
        Get
            Return _idBackup
        End Get
        Set(value As System.Int32)
            If _idBackup <> value Then
                _idBackup = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdCliente() As System.Int32
        Get
            Return _idCliente
        End Get
        Set(value As System.Int32)
            If _idCliente <> value Then
                _idCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdDispositivo() As System.Int32
        Get
            Return _idDispositivo
        End Get
        Set(value As System.Int32)
            If _idDispositivo <> value Then
                _idDispositivo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmBD() As System.String
        Get
            Return _nmBD
        End Get
        Set(value As System.String)
            If _nmBD <> value Then
                _nmBD = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmEstanciaBD() As System.String
        Get
            Return _nmEstanciaBD
        End Get
        Set(value As System.String)
            If _nmEstanciaBD <> value Then
                _nmEstanciaBD = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoPlanoDeBackup() As System.Int32
        Get
            Return _noPlanoDeBackup
        End Get
        Set(value As System.Int32)
            If _noPlanoDeBackup <> value Then
                _noPlanoDeBackup = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmDispositivo() As System.String
        Get
            Return _nmDispositivo
        End Get
        Set(value As System.String)
            If _nmDispositivo <> value Then
                _nmDispositivo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsSerie() As System.String
        Get
            Return _dsSerie
        End Get
        Set(value As System.String)
            If _dsSerie <> value Then
                _dsSerie = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmApelido() As System.String
        Get
            Return _nmApelido
        End Get
        Set(value As System.String)
            If _nmApelido <> value Then
                _nmApelido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoPortaHospedado() As System.String
        Get
            Return _noPortaHospedado
        End Get
        Set(value As System.String)
            If _noPortaHospedado <> value Then
                _noPortaHospedado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As System.Int32
        Get
            Return _noCheckSum
        End Get
        Set(value As System.Int32)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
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
    ''' Writes the backing fields directly and bypasses the setters, so _icFoiAtualizado keeps its
    ''' current value. Integer fields become 0 and text fields become empty, while NoEdicaoObjeto
    ''' and IcSincronizando are left as they are.
    ''' </summary>
    Public Sub Limpar()
        _dsCaminhoBackupEspelho1 = String.Empty
        _dsCaminhoBackupEspelho2 = String.Empty
        _dsCaminhoBackupLocal = String.Empty
        _dsCaminhoBackupNuvem = String.Empty
        _idBackup = Nothing
        _idCliente = Nothing
        _idDispositivo = Nothing
        _nmBD = String.Empty
        _nmEstanciaBD = String.Empty
        _noPlanoDeBackup = Nothing
        _nmDispositivo = String.Empty
        _dsSerie = String.Empty
        _nmApelido = String.Empty
        _noPortaHospedado = String.Empty
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' True once any tracked setter has changed a value since construction or since the last
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads the row for IdBackup through the setters, which raises the change flag, and then
    ''' resets that flag so a freshly loaded object counts as unchanged.
    ''' </summary>
    Friend Sub _consultar()

        ' Nothing compared with an Int32 means 0, so an unset or cleared IdBackup is rejected
        ' before any database access.
        If IdBackup() = Nothing Then
            Throw New Exception("Erro na consulta da Backups, não foi informado o código para pesquisa")
        End If

        Dim BackupsDAL As IBackupsDAL = FabricaDeDados.FabricarBackupsDAL
        Dim dr As DbDataReader = Nothing

        Try

            dr = BackupsDAL._consultar(BDados, IdBackup, Nothing, Nothing)

            ' Only the first row is read. If none comes back, the fields keep their earlier values
            ' and the flag is still reset. Each DBNull becomes an empty string or 0.
            If dr.Read Then
                If Not dr("DsCaminhoBackupEspelho1") Is DBNull.Value Then DsCaminhoBackupEspelho1 = CType(dr("DsCaminhoBackupEspelho1"), System.String) Else DsCaminhoBackupEspelho1 = String.Empty
                If Not dr("DsCaminhoBackupEspelho2") Is DBNull.Value Then DsCaminhoBackupEspelho2 = CType(dr("DsCaminhoBackupEspelho2"), System.String) Else DsCaminhoBackupEspelho2 = String.Empty
                If Not dr("DsCaminhoBackupLocal") Is DBNull.Value Then DsCaminhoBackupLocal = CType(dr("DsCaminhoBackupLocal"), System.String) Else DsCaminhoBackupLocal = String.Empty
                If Not dr("DsCaminhoBackupNuvem") Is DBNull.Value Then DsCaminhoBackupNuvem = CType(dr("DsCaminhoBackupNuvem"), System.String) Else DsCaminhoBackupNuvem = String.Empty
                If Not dr("IdBackup") Is DBNull.Value Then IdBackup = CType(dr("IdBackup"), System.Int32) Else IdBackup = Nothing
                If Not dr("IdCliente") Is DBNull.Value Then IdCliente = CType(dr("IdCliente"), System.Int32) Else IdCliente = Nothing
                If Not dr("IdDispositivo") Is DBNull.Value Then IdDispositivo = CType(dr("IdDispositivo"), System.Int32) Else IdDispositivo = Nothing
                If Not dr("NmBD") Is DBNull.Value Then NmBD = CType(dr("NmBD"), System.String) Else NmBD = String.Empty
                If Not dr("NmEstanciaBD") Is DBNull.Value Then NmEstanciaBD = CType(dr("NmEstanciaBD"), System.String) Else NmEstanciaBD = String.Empty
                If Not dr("NoPlanoDeBackup") Is DBNull.Value Then NoPlanoDeBackup = CType(dr("NoPlanoDeBackup"), System.Int32) Else NoPlanoDeBackup = Nothing
                If Not dr("NmDispositivo") Is DBNull.Value Then NmDispositivo = CType(dr("NmDispositivo"), System.String) Else NmDispositivo = String.Empty
                If Not dr("DsSerie") Is DBNull.Value Then DsSerie = CType(dr("DsSerie"), System.String) Else DsSerie = String.Empty
                If Not dr("NmApelido") Is DBNull.Value Then NmApelido = CType(dr("NmApelido"), System.String) Else NmApelido = String.Empty
                If Not dr("NoPortaHospedado") Is DBNull.Value Then NoPortaHospedado = CType(dr("NoPortaHospedado"), System.String) Else NoPortaHospedado = String.Empty
                ' The checksum column is named No_CheckSum, unlike the property.
                If Not dr("No_CheckSum") Is DBNull.Value Then NoCheckSum = CType(dr("No_CheckSum"), System.Int32) Else NoCheckSum = Nothing
            End If
            _icFoiAtualizado = False
        Catch ex As Exception
            ' Throw ex rethrows the same exception object, which resets its stack trace to this
            ' line.
            Throw ex
        Finally
            ' Closes the reader on success and on failure; dr stays Nothing if the DAL call itself
            ' threw.
            If dr IsNot Nothing Then dr.Close()
        End Try

    End Sub

    Friend Sub _salvar()

        Try

            ' Incluindo and Alterando are taken as given. Any other mode asks the DAL whether
            ' IdBackup already exists and updates or inserts to match.
            If NoEdicaoObjeto = TipoEdicao.Incluindo Then
                _incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.Alterando Then
                _alterar()
            Else
                Dim BackupsDAL As IBackupsDAL = FabricaDeDados.FabricarBackupsDAL
                If BackupsDAL._existe(BDados, IdBackup) Then _alterar() Else _incluir()
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Friend Function _incluir() As System.Int32

        Try
            'Cria instâncias necessárias
            Dim BackupsDAL As IBackupsDAL = FabricaDeDados.FabricarBackupsDAL
            ' The new identifier is fetched from the DAL and assigned before validation, so it
            ' stays set on this object even if the DAL insert then throws.
            IdBackup = _consultarIdentificadorBackups(BackupsDAL)

            'Executa funções de validação, caso hajam pendências de validação será disparado uma exceção
            _validar()

            ' _validar checks the checksum only when NoEdicaoObjeto is Alterando, so on this path
            ' it adds no errors before the insert.
            BackupsDAL._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try

        Return IdBackup

    End Function

    Friend Function _alterar() As System.Int32
        Try

            ' Validation runs before the change comparison, so a stale checksum raises
            ' ErroValidacaoException even when no field differs.
            _validar()
            Dim BackupsDAL As IBackupsDAL = FabricaDeDados.FabricarBackupsDAL

            ' Reloads the stored row into a clone and compares it with this object; an unchanged
            ' record skips the write.
            If _registroFoiAlterado() Then
                BackupsDAL._alterar(BDados, Me)
            Else
                ' Exit Function here returns 0, the Int32 default, rather than IdBackup.
                Exit Function
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return IdBackup

    End Function

    Friend Sub _excluir()
        Try
            Dim BackupsDAL As IBackupsDAL = FabricaDeDados.FabricarBackupsDAL
            ' Deletes by IdBackup alone; the checksum is not checked on this path.
            BackupsDAL._excluir(BDados, IdBackup)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Métodos Internos"
    ''' <summary>
    ''' Example: in memory DsCaminhoBackupLocal is "B" while the stored row holds "A". The clone is
    ''' reloaded to "A", _objetoEIgual returns False, and this returns True, so _alterar writes.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries IdBackup, which its _consultar needs; the other copied values are then
        ' overwritten by the stored row.
        Dim BackupsTMP As BackupsBO = _clonarObjeto()
        BackupsTMP._consultar()
        Return Not _objetoEIgual(BackupsTMP)
    End Function

    Friend Function _clonarObjeto() As BackupsBO
        ' Copies the ten fields that _objetoEIgual compares. NmDispositivo, DsSerie, NmApelido,
        ' NoPortaHospedado and NoCheckSum are not copied.
        Dim BackupsBO As New BackupsBO(BDados)
        With BackupsBO
            .DsCaminhoBackupEspelho1 = DsCaminhoBackupEspelho1
            .DsCaminhoBackupEspelho2 = DsCaminhoBackupEspelho2
            .DsCaminhoBackupLocal = DsCaminhoBackupLocal
            .DsCaminhoBackupNuvem = DsCaminhoBackupNuvem
            .IdBackup = IdBackup
            .IdCliente = IdCliente
            .IdDispositivo = IdDispositivo
            .NmBD = NmBD
            .NmEstanciaBD = NmEstanciaBD
            .NoPlanoDeBackup = NoPlanoDeBackup
        End With
        Return BackupsBO
    End Function

    ''' <summary>
    ''' Returns False at the first differing field. String fields use VB comparison, so Nothing
    ''' equals an empty string.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal BackupsBO As BackupsBO) As Boolean
        With BackupsBO
            If .DsCaminhoBackupEspelho1 <> DsCaminhoBackupEspelho1 Then Return False
            If .DsCaminhoBackupEspelho2 <> DsCaminhoBackupEspelho2 Then Return False
            If .DsCaminhoBackupLocal <> DsCaminhoBackupLocal Then Return False
            If .DsCaminhoBackupNuvem <> DsCaminhoBackupNuvem Then Return False
            If .IdBackup <> IdBackup Then Return False
            If .IdCliente <> IdCliente Then Return False
            If .IdDispositivo <> IdDispositivo Then Return False
            If .NmBD <> NmBD Then Return False
            If .NmEstanciaBD <> NmEstanciaBD Then Return False
            If .NoPlanoDeBackup <> NoPlanoDeBackup Then Return False
        End With
        Return True
    End Function

    #Region "Métodos Customizados pelo Desenvolvedor"
    #End Region
#End Region

#Region "Métodos Privados"

    Private Function _consultarIdentificadorBackups(ByRef dal As IBackupsDAL) As System.Int32

        ' The identifier for a new record comes from the DAL, using the current BancoDeDados.
        Return dal._consultarIdentificador(BDados)

    End Function

    ''' <summary>
    ''' Collects business errors into a list and, if any were found, throws one
    ''' ErroValidacaoException that carries them.
    ''' </summary>
    Private Sub _validar()
        Dim BackupsDAL As IBackupsDAL = FabricaDeDados.FabricarBackupsDAL
        Dim lsErroNegocio As New List(Of ExceptionValidacaoVO)
        Dim icOcorreuErro As Boolean = False

        Dim _nrResultado As System.Int32
        If NoEdicaoObjeto = TipoEdicao.Alterando Then
            ' Example: the object was loaded with NoCheckSum 5 and the stored row now reports 6.
            ' Because 6 <> 5, an IdBackup error is added and the save is stopped.
            _nrResultado = BackupsDAL._obterNoCheckSum(BDados, IdBackup)
            If _nrResultado <> NoCheckSum Then
                lsErroNegocio.Add(New ExceptionValidacaoVO("IdBackup", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icOcorreuErro = True
            End If
        End If

        If icOcorreuErro Then
            ' The message includes the IdBackup value, and the list of ExceptionValidacaoVO
            ' travels with the exception.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", IdBackup.ToString), Nothing, lsErroNegocio)
        End If
    End Sub

    #Region "Métodos Customizados pelo Desenvolvedor"

    #End Region



#End Region
End Class
