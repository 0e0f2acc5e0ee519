''' <summary>
''' Mutable settings record for one backup, holding integer ids for the record, client, plan and
''' post plus a port number, and text for names, a series, a database and instance name, and four
''' storage paths. Each property only reads or writes its own field, so no value is checked, trimmed
''' or derived from another.
''' </summary>
Public Class BackupVO

    ''' <summary>
    ''' Field casing is mixed (_IdBackup, _nmApelido); VB names ignore case, so a new field that
    ''' differs from an existing one only by case would clash with it.
    ''' </summary>
    Private _IdBackup As Integer
    Private _IdCliente As Integer
    Private _nmApelido As String
    Private _NmDispositivo As String
    ''' <summary>
    ''' Integer with no range check; zero is the unset default and cannot be told apart from an
    ''' explicit zero.
    ''' </summary>
    Private _NoPortaHospedado As Integer
    Private _NoPlanoDeBackup As Integer
    Private _dsSerie As String
    Private _IdPosto As Integer
    Private _NmBD As String
    Private _NmEstanciaBD As String
    ''' <summary>
    ''' The four path strings are independent, and none falls back to another; an unset path reads
    ''' as Nothing, so callers must check it before use.
    ''' </summary>
    Private _DsCaminhoBackupNuvem As String
    Private _DsCaminhoBackupLocal As String
    ''' <summary>
    ''' The two mirror paths are separate fields rather than a collection, so code that walks every
    ''' destination must read both by name.
    ''' </summary>
    Private _DsCaminhoBackupEspelho1 As String
    Private _DsCaminhoBackupEspelho2 As String

    Public Property IdBackup() As Integer
        Get
            Return _IdBackup
        End Get
        Set(ByVal value As Integer)
            _IdBackup = value
        End Set
    End Property

    Public Property IdCliente() As Integer
        Get
            Return _IdCliente
        End Get
        Set(ByVal value As Integer)
            _IdCliente = value
        End Set
    End Property

    Public Property NmApelido() As String
        Get
            Return _nmApelido
        End Get
        Set(ByVal value As String)
            _nmApelido = value
        End Set
    End Property

    Public Property NmDispositivo() As String
        Get
            Return _NmDispositivo
        End Get
        Set(ByVal value As String)
            _NmDispositivo = value
        End Set
    End Property


    Public Property NoPortaHospedado() As Integer
        Get
            Return _NoPortaHospedado
        End Get
        Set(ByVal value As Integer)
            _NoPortaHospedado = value
        End Set
    End Property


    Public Property NoPlanoDeBackup() As Integer
        Get
            Return _NoPlanoDeBackup
        End Get
        Set(ByVal value As Integer)
            _NoPlanoDeBackup = value
        End Set
    End Property


    Public Property DsSerie() As String
        Get
            Return _dsSerie
        End Get
        Set(ByVal value As String)
            _dsSerie = value
        End Set
    End Property

    Public Property IdPosto() As Integer
        Get
            Return _IdPosto
        End Get
        Set(ByVal value As Integer)
            _IdPosto = value
        End Set
    End Property


    Public Property NmBD() As String
        Get
            Return _NmBD
        End Get
        Set(ByVal value As String)
            _NmBD = value
        End Set
    End Property

    Public Property NmEstanciaBD() As String
        Get
            Return _NmEstanciaBD
        End Get
        Set(ByVal value As String)
            _NmEstanciaBD = value
        End Set
    End Property

    Public Property DsCaminhoBackupNuvem() As String
        Get
            Return _DsCaminhoBackupNuvem
        End Get
        Set(ByVal value As String)
            _DsCaminhoBackupNuvem = value
        End Set
    End Property

    Public Property DsCaminhoBackupLocal() As String
        Get
            Return _DsCaminhoBackupLocal
        End Get
        Set(ByVal value As String)
            _DsCaminhoBackupLocal = value
        End Set
    End Property


    Public Property DsCaminhoBackupEspelho1() As String
        Get
            Return _DsCaminhoBackupEspelho1
        End Get
        Set(ByVal value As String)
            _DsCaminhoBackupEspelho1 = value
        End Set
    End Property


    Public Property DsCaminhoBackupEspelho2() As String
        Get
            Return _DsCaminhoBackupEspelho2
        End Get
        Set(ByVal value As String)
            _DsCaminhoBackupEspelho2 = value
        End Set
    End Property


End Class
