' Turns an authorizing-network code from a TEF transaction into a readable network name, and
' returns any code it does not recognise unchanged.
Imports System.Web.Mvc
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumeradores.TEF
Imports BriviLio.Valor.Comum.Input
Imports BriviLio.Valor.Comum.Output
Imports BriviLio.Valor.Comum.Output.ItemRetornoVal
Imports BriviLio.Valor.Controlador

Partial Public Class HomeController
    Inherits System.Web.Mvc.Controller

#Region  "Metodos privados"

    Private Function ObterRedeAutorizadora(ByVal DsRedeAutorizadora As String) As String

        Select Case DsRedeAutorizadora
            ' The first three codes match in both their five-digit and four-digit forms, so a
            ' value with or without one leading zero gives the same name.
            Case "00001", "0001"
                Return "Tecban"
            Case "00004", "0004"
                Return "Visanet"
            Case "00005", "0005"
                Return "Redecard"
            Case "00006"
                Return "Amex"
            Case "00021"
                Return "Banrisul"
            Case "00031"
                Return "Ticket combustível"
            Case "00082"
                Return "GetNet"
            ' This code yields the same name as 00004/0004, so two codes can share one label.
            Case "00125"
                Return "Visanet"
            ' Any unlisted code comes back exactly as given rather than raising an error.
            Case Else
                Return DsRedeAutorizadora
        End Select
    End Function


#End Region

End Class
