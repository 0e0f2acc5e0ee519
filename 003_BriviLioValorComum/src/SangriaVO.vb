''' <summary>
''' Holds five decimal cash amounts, including a total; nothing here derives that total.
''' </summary>
Public Class SangriaVO

    Public Property VlDinheiro As Decimal
    Public Property VlOutros As Decimal
    Public Property VlSangriaDinheiro As Decimal
    Public Property VlSangriaOutros As Decimal
    Public Property VlTotalSangrado As Decimal

End Class
