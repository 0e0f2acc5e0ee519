' Stand-in for the run-time library's CreateObject, which under Mono asks Type.GetTypeFromProgID
' (not implemented there) and fails with "Cannot create ActiveX component.". It sits in namespace
' BriviLio, which encloses BriviLio.Valor and BriviLio.Valor.Comum, so the program's unqualified
' CreateObject calls find it before the Microsoft.VisualBasic import. The class it makes is one of
' the program's loaded assemblies whose ProgId attribute, or else full name, is the ProgId asked.
Imports System.Reflection
Imports System.Runtime.InteropServices

Namespace Global.BriviLio

    Public Module CriarObjeto

        Public Function CreateObject(ByVal ProgId As String, Optional ByVal ServerName As String = "") As Object
            ' The program's assemblies, not the run-time's own (in the GAC).
            For Each Montagem As Assembly In AppDomain.CurrentDomain.GetAssemblies().Where(Function(a) Not a.GlobalAssemblyCache)
                Dim Tipos As Type()
                Try
                    Tipos = Montagem.GetTypes()
                Catch ex As ReflectionTypeLoadException
                    Tipos = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
                End Try
                For Each Tipo As Type In Tipos
                    Dim Atributo As ProgIdAttribute = Tipo.GetCustomAttribute(Of ProgIdAttribute)()
                    If String.Equals(If(Atributo Is Nothing, Tipo.FullName, Atributo.Value), ProgId, StringComparison.OrdinalIgnoreCase) Then
                        Return Activator.CreateInstance(Tipo)
                    End If
                Next
            Next
            Throw New Exception("Cannot create ActiveX component.")
        End Function

    End Module

End Namespace
