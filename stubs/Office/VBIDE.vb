' Stand-in for the VBA project object model of Office (VBIDE, Microsoft.Vbe.Interop): what
' Exporti_KNJ._CreateMacro calls. A workbook's VBA project keeps the modules added to it and their
' code.
Namespace Global.VBIDE

    Public Class VBProject
        Public ReadOnly Property VBComponents As New VBComponents
    End Class

    Public Class VBComponents
        Public ReadOnly Property Moduli As New List(Of VBComponent)

        Public Function Add(ByVal ComponentType As vbext_ComponentType) As VBComponent
            Dim objModul As New VBComponent With {.Type = ComponentType, .Name = "Module" & (Moduli.Count + 1)}
            Moduli.Add(objModul)
            Return objModul
        End Function
    End Class

    Public Class VBComponent
        Public Property Name As String
        Public Property Type As vbext_ComponentType
        Public ReadOnly Property CodeModule As New CodeModule
    End Class

    Public Class CodeModule
        Public ReadOnly Property Koda As New Text.StringBuilder

        Public Sub AddFromString(ByVal [String] As String)
            Koda.Append([String])
        End Sub
    End Class

    Public Enum vbext_ComponentType
        vbext_ct_StdModule = 1
    End Enum

End Namespace
