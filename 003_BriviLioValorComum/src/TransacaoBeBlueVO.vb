''' <summary>
''' Identifies a sale by note type, note number and an identifying text, all given to the
''' constructor. The properties stay writable afterwards.
''' </summary>
Public Class TransacaoBeBlueVO
    Public Property CdTipoNF As Integer 
    Public Property NoNota As Integer
    Public Property DsIdentificacaoVenda As String

    Public Sub New(CdTipoNF As Integer, NoNota As Integer, DsIdentificacaoVenda As String)
        Me.CdTipoNF = CdTipoNF
        Me.NoNota = NoNota
        Me.DsIdentificacaoVenda = DsIdentificacaoVenda
    End Sub
End Class
