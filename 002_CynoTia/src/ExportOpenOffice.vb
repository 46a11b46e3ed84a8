''' <summary>
''' Drives an OpenOffice/LibreOffice Writer instance through late-bound COM automation: it opens
''' documents, inserts and sizes logo pictures, adds frames and moves to bookmarks. Every helper
''' reaches the office through the chain ThisComponent, StarDesktop, CreateUnoService and
''' GetProcessServiceManager, and that chain calls CreateObject anew each time, so nothing is
''' cached. The public insert routines first load the file with _OdpriWriterDoc. They then rely on
''' the desktop reporting that document as the current component when InsertPicture places graphics
''' at a cursor.
''' </summary>
Module ExportOpenOffice
    ''' <summary>
    ''' For each logo entry, the image under the current directory is deleted, rebuilt by
    ''' _VrniSlikoFromLogotipi and saved under the same relative name, so the inserted file is the
    ''' one just written. A Nothing array only opens the document.
    ''' </summary>
    Public Sub _InsertPicture_OpenOffice(ByVal _sFileName As Object, ByVal _aLogoTipi As Object)
        Dim _iCounterSlik As Integer
        Dim args(-1) As Object
        Call _OdpriWriterDoc(_sFileName)
        If _aLogoTipi IsNot Nothing Then
            For _iCounterSlik = 0 To UBound(_aLogoTipi)
                If System.IO.File.Exists(CurDir.ToString & "\" & _aLogoTipi(_iCounterSlik)._sPotDoLogotipa) Then
                    System.IO.File.Delete(CurDir.ToString & "\" & _aLogoTipi(_iCounterSlik)._sPotDoLogotipa)
                End If
                Dim _myImage As System.Drawing.Image = _VrniSlikoFromLogotipi(_aLogoTipi(_iCounterSlik)._sPotDoLogotipa, False)
                _myImage.Save(CurDir.ToString & "\" & _aLogoTipi(_iCounterSlik)._sPotDoLogotipa)
                _myImage.Dispose()
                _myImage = Nothing
                Dim _oLogo As Object = InsertPicture(CurDir.ToString & "\" & _aLogoTipi(_iCounterSlik)._sPotDoLogotipa)
                ' The size is applied to the graphic object returned for the logo just inserted. Size is the
                ' stored value times 37, e.g. _nHeight 10 gives 370.
                Call SetSize( _
                _oLogo, _
                _aLogoTipi(_iCounterSlik)._nHeight * 37, _
                _aLogoTipi(_iCounterSlik)._nWidth * 37)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Opens the document and inserts one picture from AppVars._gsPotDoIzpisov plus the given name,
    ''' then sets it transparent with text wrapping through it. Exceptions are only written to the
    ''' history log by _HisLog and are not rethrown.
    ''' </summary>
    Public Sub _InsertPicture_OpenOfficeDatotekeBinaary(ByVal _sFileName As String, ByVal _sLogoDatoteke_Binary As String)
        Dim args(-1) As Object
        Dim _myImage As System.Drawing.Image

        Try
            Call _OdpriWriterDoc(_sFileName)
            Dim _oLogo As Object = InsertPicture(AppVars._gsPotDoIzpisov & "\" & _sLogoDatoteke_Binary)

            Dim args1(-1) As Object
            Dim doc1, dispatch1 As Object
            doc1 = _oLogo
            doc1.setpropertyvalue("IsTransparent", 1)
            doc1.setpropertyvalue("WrapTextMode", "THROUGHT")

        Catch ex As Exception
            Call CynoTia.HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString & "/" & ex.StackTrace.ToString, False)

        Finally
            If _myImage IsNot Nothing Then _myImage.Dispose()
            _myImage = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Builds a com.sun.star.awt.Size struct through the bridge and passes it to the object's
    ''' setSize. Values are used unchanged, so callers scale them first, as the ×37 above does.
    ''' </summary>
    Sub SetSize(MyObject As Object, Height As Long, Width As Long)
     Dim oSize As Object
     Dim oNewObj As New Object
     oSize = CreateUnoStruct("com.sun.star.awt.Size")
     oSize.Height = Height
     OSize.Width = Width
     MyObject.setSize(OSize)
    End Sub
    ''' <summary>
    ''' Copies the coordinates into a Point and passes it to SetPosition with no unit conversion.
    ''' </summary>
    Sub SetPos_XY(MyObject As Object, x As Long, Y As Long)
     Dim oPoint As Point
     oPoint.X = x
     oPoint.Y = Y
     MyObject.SetPosition(oPoint)
    End Sub
    ''' <summary>
    ''' A String key looks the graphic up by name and an Integer key by index. Any other type, such
    ''' as a Long, yields Nothing. For example, GetGraphicObject(0) returns the first graphic.
    ''' </summary>
    Function GetGraphicObject(Key) As Object
        If VarType(Key) = vbString Then
            GetGraphicObject = GetGraphicObjects.getByName(Key)
        ElseIf VarType(Key) = vbInteger Then
            GetGraphicObject = GetGraphicObjects.getByIndex(Key)
        Else
            GetGraphicObject = Nothing
        End If
    End Function
    Function GetGraphicObjects() as Object
     GetGraphicObjects = ThisComponent.getGraphicObjects
    End Function
    ''' <summary>
    ''' Creates a Writer GraphicObject, points its GraphicURL at the converted path and inserts it
    ''' at a new text cursor without absorbing text. The returned object is the one now in the
    ''' document, so later property changes show on the page.
    ''' </summary>
    Function InsertPicture (Filepath As String) As Object
     Dim MyGraphicObject As Object
     Dim MyText As Object
     MyGraphicObject = ThisComponent.createInstance("com.sun.star.text.GraphicObject")
     MyGraphicObject.GraphicURL = ConvertToURL(Filepath)
     MyText = ThisComponentText()
     MyText.InsertTextContent(TextCursor(), MyGraphicObject, False)
     InsertPicture = MyGraphicObject
    End Function
    ''' <summary>
    ''' Inserts the picture as InsertPicture does, then dispatches .uno:SendToBack on the current
    ''' frame. The function returns the frame, not the graphic.
    ''' </summary>
    Function InsertPictureVOzadje (Filepath As String) As Object
     Dim MyGraphicObject As Object
     Dim doc, dispatch As Object
     Dim MyText As Object
    ' Create a new graphic object
     MyGraphicObject = ThisComponent.createInstance("com.sun.star.text.GraphicObject")
     MyGraphicObject.GraphicURL = ConvertToURL(Filepath)
     MyText = ThisComponentText()
     MyText.InsertTextContent(TextCursor(), MyGraphicObject, False)

    Dim args(1) As Object
    Dim MyShape As Object

    ' Overload the previous object with the same shape type
         MyShape        = ThisComponent.createInstance("com.sun.star.drawing.GraphicObjectShape")

    ' Set wrap superposition options: Surround THROUGHT (1 of com.sun.star.text.WrapTextMode)
        MyShape.Surround                 = 1

    ' Position of default text object drawing ( 3, 5 are usually suitable
    ' values for superimposed text). 
    ' The same value should be set to the textbox as I will set back
    ' the text object in the background to the bottom
         MyShape.ZOrder(5)

    ' Set 'Source of document 2' to the lowest layer
      doc = ThisComponent.CurrentController.Frame
      dispatch = CreateUnoService("com.sun.star.frame.DispatchHelper")
      dispatch.executeDispatch(doc, ".uno:SendToBack", "", 0, args)
      InsertPictureVOzadje = doc

    End Function
    ''' <summary>
    ''' Dispatches .uno:InsertFrame on the current frame with five PropertyValue arguments: anchor
    ''' type 0, then position and size taken straight from the parameters. No result is assigned.
    ''' </summary>
    Function InsertFrame(Height As Long, Width As Long, PosX As Long, PosY As Long)
        Dim frame, dispatch , workarea As Object
        Dim pvFrame(4)
        frame = ThisComponent.CurrentController.Frame
        dispatch = CreateUnoService("com.sun.star.frame.DispatchHelper")
    ' Class Type creation of Arguments
        pvFrame(0) = CreateUnoStruct("com.sun.star.beans.PropertyValue")
        pvFrame(1) = CreateUnoStruct("com.sun.star.beans.PropertyValue")
        pvFrame(2) = CreateUnoStruct("com.sun.star.beans.PropertyValue")
        pvFrame(3) = CreateUnoStruct("com.sun.star.beans.PropertyValue")
        pvFrame(4) = CreateUnoStruct("com.sun.star.beans.PropertyValue")
    ' Assign properties
        pvFrame(0).Name        = "AnchorType"
        pvFrame(0).Value        = 0
        pvFrame(1).Name        = "Pos.X"
        pvFrame(1).Value        = PosX
        pvFrame(2).Name        = "Pos.Y"
        pvFrame(2).Value        = PosY
        pvFrame(3).Name        = "Size.Width"
        pvFrame(3).Value        = Width
        pvFrame(4).Name        = "Size.Height"
        pvFrame(4).Value        = Height
        dispatch.executeDispatch(frame, ".uno:InsertFrame", "", 0, pvFrame)
        frame = ThisComponent.CurrentController.Frame
        dispatch = CreateUnoService("unoidl.com.sun.star.text.XTextCursor")

    End Function
    ''' <summary>
    ''' Moves the visible view cursor to the named bookmark's anchor. GetBookmark returns Nothing
    ''' when no bookmark has that name.
    ''' </summary>
    Sub GotoBookmark(Name As String)
    Dim MyBookmark As Object
    Dim Mytext As Object
     MyBookmark = GetBookmark(Name)
     Mytext = MyBookmark.Getanchor
     ViewCursor().GoToRange(Mytext, False)
    End Sub
    Function GetBookmark(Name As String) As Object
     If GetBookmarks().HasByName(Name) = True Then
      GetBookmark = GetBookmarks().GetByName(Name)
     End If
    End Function
    Function GetBookmarks()
     GetBookmarks = ThisComponent.getBookmarks()
    End Function
    ''' <summary>
    ''' Loads an empty Calc document into a new frame ("_blank") with no load arguments.
    ''' </summary>
    Function CreateNewCalcDoc() As Object
     Dim args(-1) As Object
     CreateNewCalcDoc = StarDesktop.LoadComponentFromUrl("private:factory/scalc", "_blank", 0, args)
    End Function
    Function CreateNewWriterDoc() As Object
     Dim args(-1) As Object
     CreateNewWriterDoc = StarDesktop.LoadComponentFromUrl("private:factory/swriter", "_blank", 0, args)
    End Function
    ''' <summary>
    ''' Loads the file into a new visible, editable frame. The path is converted by
    ''' Exporti_KNJ._ConvertToUrl and not by this module's ConvertToURL.
    ''' </summary>
    Function _OdpriWriterDoc(ByVal _sFullPathImeDatoteke As String) As Object
     Dim args(2)
     args(0) = Exporti_KNJ._MakePropertyValue("ReadOnly", False)
     args(1) = Exporti_KNJ._MakePropertyValue("Password", "secret")
     args(2) = Exporti_KNJ._MakePropertyValue("Hidden", False)

     _OdpriWriterDoc = StarDesktop.LoadComponentFromUrl(Exporti_KNJ._ConvertToUrl(_sFullPathImeDatoteke), "_blank", 0, args)
    End Function
    ''' <summary>
    ''' The cursor is made from the text holding the view cursor, so inserts land in the same text
    ''' the user sees.
    ''' </summary>
    Function TextCursor()
     TextCursor = ViewCursorText().CreateTextCursor()
    End Function
    Function ThisComponentText() 
     ThisComponentText = ThisComponent.GetText()
    End Function
    Function ObjetXCurrentController() 
     ObjetXCurrentController = ThisComponent.getCurrentController()
    End Function
    Function ViewCursorText() 
     ViewCursorText = ViewCursor().GetText()
    End Function
    Function ViewCursor() 
     ViewCursor = ObjetXCurrentController().GetViewCursor()
    End Function
    Function ConvertToURL(Filepath As String) As String
     Dim Substitution As String
     Substitution = Replace(FilePath, "\", "/")
     ConvertToURL = "file:///" & Substitution
    End Function
    ''' <summary>
    ''' UNO structs are obtained through Bridge_GetStruct, while services go through CreateInstance
    ''' below.
    ''' </summary>
    Function CreateUnoStruct(Service As String) As Object
     CreateUnoStruct = GetProcessServiceManager().Bridge_GetStruct(Service)
    End Function
    Function CreateUnoService(Service As String) As Object
     CreateUnoService = GetProcessServiceManager().CreateInstance(Service)
    End Function
    ''' <summary>
    ''' Looked up afresh on each call, so it follows whichever component the desktop reports as
    ''' current at that moment.
    ''' </summary>
    Function ThisComponent()
     ThisComponent = StarDesktop().getCurrentComponent()
    End Function
    Function StarDesktop() As Object
     StarDesktop = CreateUnoService("com.sun.star.frame.Desktop")
    End Function
    ''' <summary>
    ''' Creates a new COM ServiceManager on every call, and every helper above starts here.
    ''' </summary>
    Function GetProcessServiceManager()
     GetProcessServiceManager = CreateObject("com.sun.star.ServiceManager","")
    End Function

End Module
