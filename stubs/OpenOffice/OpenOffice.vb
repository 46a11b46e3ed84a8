' Stand-in for the OpenOffice/LibreOffice UNO ServiceManager that the program reaches through
' CreateObject("com.sun.star.ServiceManager") and late binding (ExportOpenOffice, Exporti_KNJ.xxx_CreateExcelFile
' and Exporti_KNJ._MakePropertyValue): the members those calls use. As in the office, one desktop serves every ServiceManager
' of the process: it keeps the documents loaded into it (their URL and load arguments) and the
' pictures put into them, and the last one loaded is its current component.
Namespace Global.com.sun.star

    Public Class ServiceManager
        Private Shared ReadOnly _objNamizje As New frame.Desktop

        ''' <summary>
        ''' Only the desktop is offered here; the office's service manager provides many other
        ''' services.
        ''' </summary>
        Public Function createInstance(ByVal ServiceSpecifier As String) As Object
            Select Case ServiceSpecifier
                Case "com.sun.star.frame.Desktop" : Return _objNamizje
                Case Else : Throw New ArgumentException("Service not available: " & ServiceSpecifier)
            End Select
        End Function

        ''' <summary>
        ''' Only two structs are built here; the office's Automation bridge makes any UNO struct by
        ''' name.
        ''' </summary>
        Public Function Bridge_GetStruct(ByVal StructName As String) As Object
            Select Case StructName
                Case "com.sun.star.beans.PropertyValue" : Return New beans.PropertyValue
                Case "com.sun.star.awt.Size" : Return New awt.Size
                Case Else : Throw New ArgumentException("Unknown struct: " & StructName)
            End Select
        End Function
    End Class

End Namespace

Namespace Global.com.sun.star.beans
    Public Class PropertyValue
        Public Property Name As String
        Public Property Value As Object
    End Class
End Namespace

Namespace Global.com.sun.star.awt
    Public Class Size
        Public Property Width As Integer
        Public Property Height As Integer
    End Class
End Namespace

Namespace Global.com.sun.star.frame

    Public Class Desktop
        Public ReadOnly Property Dokumenti As New List(Of text.TextDocument)

        ''' <summary>Loads the file (or a new document for a private:factory URL) and makes it the current component.</summary>
        Public Function loadComponentFromURL(ByVal URL As String, ByVal TargetFrameName As String, ByVal SearchFlags As Integer, ByVal Arguments As Object()) As Object
            ' Nothing is read from the URL here; the office loads the file's content into the
            ' component.
            Dim objDok As New text.TextDocument With {.URL = URL, .Args = Arguments}
            Dokumenti.Add(objDok)
            Return objDok
        End Function

        Public Function getCurrentComponent() As Object
            Return Dokumenti.LastOrDefault()
        End Function
    End Class

End Namespace

Namespace Global.com.sun.star.text

    Public Class TextDocument
        Public Property URL As String
        Public Property Args As Object()
        Public ReadOnly Property Vsebina As New List(Of Object)
        Private ReadOnly _objKontroler As New Controller(Me)

        Public Function createInstance(ByVal ServiceSpecifier As String) As Object
            If ServiceSpecifier = "com.sun.star.text.GraphicObject" Then Return New GraphicObject
            Throw New ArgumentException("Service not available: " & ServiceSpecifier)
        End Function

        Public Function getCurrentController() As Object
            Return _objKontroler
        End Function

        Public ReadOnly Property CurrentController As Object
            Get
                Return _objKontroler
            End Get
        End Property

        Public Function getText() As Object
            Return New Text(Me)
        End Function

        ''' <summary>The pictures in the document, in the order they were put in.</summary>
        Public Function getGraphicObjects() As Object
            Return New GraphicObjects(Vsebina.OfType(Of GraphicObject)().ToList())
        End Function
    End Class

    Public Class Controller
        Private ReadOnly _objDok As TextDocument

        Friend Sub New(ByVal objDok As TextDocument)
            _objDok = objDok
        End Sub

        Public Function getViewCursor() As Object
            Return New TextCursor(_objDok)
        End Function
    End Class

    Public Class TextCursor
        Private ReadOnly _objDok As TextDocument

        Friend Sub New(ByVal objDok As TextDocument)
            _objDok = objDok
        End Sub

        Public Function getText() As Object
            Return New Text(_objDok)
        End Function
    End Class

    Public Class Text
        Private ReadOnly _objDok As TextDocument

        Friend Sub New(ByVal objDok As TextDocument)
            _objDok = objDok
        End Sub

        Public Function createTextCursor() As Object
            Return New TextCursor(_objDok)
        End Function

        Public Sub insertTextContent(ByVal xRange As Object, ByVal xContent As Object, ByVal bAbsorb As Boolean)
            ' xRange and bAbsorb are ignored: the content is appended, where the office inserts it
            ' at the range, replacing its text if bAbsorb is True.
            _objDok.Vsebina.Add(xContent)
        End Sub
    End Class

    Public Class GraphicObject
        Public Property GraphicURL As String
        Public Property Size As awt.Size

        Public Sub setSize(ByVal aSize As Object)
            Size = DirectCast(aSize, awt.Size)
        End Sub
    End Class

    Public Class GraphicObjects
        Private ReadOnly _aSlike As List(Of GraphicObject)

        Friend Sub New(ByVal aSlike As List(Of GraphicObject))
            _aSlike = aSlike
        End Sub

        Public Function getByIndex(ByVal Index As Integer) As Object
            Return _aSlike(Index)
        End Function

        Public Function getCount() As Integer
            Return _aSlike.Count
        End Function
    End Class

End Namespace
