' Stand-in for Microsoft Word (Microsoft.Office.Interop.Word): a plain host of documents with the
' types, members and enums the program calls (Exporti_KNJ). A document is its text (paragraph
' marks are vbCr as in Word) plus its tables and pictures; Document.SaveAs writes the text, each
' table at its place as tab-separated rows, to the named file. A document made from a file
' (Documents.Add(file)) starts with that file's text, so saving it again keeps the file as it was.
' CreateObject finds it by its ProgId "Word.Application".
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Global.Microsoft.Office.Interop.Word

    Public Interface _Application
        Sub Quit(Optional ByVal SaveChanges As Object = Nothing, Optional ByVal OriginalFormat As Object = Nothing, Optional ByVal RouteDocument As Object = Nothing)
    End Interface

    Public Interface _Document
        Sub Close(Optional ByVal SaveChanges As Object = Nothing, Optional ByVal OriginalFormat As Object = Nothing, Optional ByVal RouteDocument As Object = Nothing)
    End Interface

    <ProgId("Word.Application")>
    Public Class Application
        Implements _Application
        Public Property Visible As Boolean
        Public Property ScreenUpdating As Boolean = True
        Public ReadOnly Property Documents As New Documents(Me)
        Public Property ActiveDocument As Document

        Public ReadOnly Property Selection As Selection
            Get
                Return New Selection(ActiveDocument)
            End Get
        End Property

        Public Sub Quit(Optional ByVal SaveChanges As Object = Nothing, Optional ByVal OriginalFormat As Object = Nothing, Optional ByVal RouteDocument As Object = Nothing) Implements _Application.Quit
            ActiveDocument = Nothing
        End Sub
    End Class

    Public Class Documents
        Private ReadOnly _objApp As Application

        Friend Sub New(ByVal objApp As Application)
            _objApp = objApp
        End Sub

        Public Function Add(Optional ByVal Template As Object = Nothing, Optional ByVal NewTemplate As Object = Nothing) As Document
            Dim objDok As New Document
            If Template IsNot Nothing Then
                objDok._objKodiranje = Encoding.GetEncoding("ISO-8859-1")
                objDok._sbBesedilo.Append(File.ReadAllText(CStr(Template), objDok._objKodiranje))
            End If
            _objApp.ActiveDocument = objDok
            Return objDok
        End Function
    End Class

    Public Class Document
        Implements _Document
        Friend ReadOnly _sbBesedilo As New StringBuilder
        ''' <summary>UTF-8 for a new document; a file's own bytes, unchanged, for one made from a file.</summary>
        Friend _objKodiranje As Encoding = New UTF8Encoding(False)
        Public ReadOnly Property PageSetup As New PageSetup
        Public ReadOnly Property Tables As New Tables(Me)
        Public ReadOnly Property Shapes As New Shapes

        ''' <summary>The text from Start to End; without them the whole document.</summary>
        Public Function Range(Optional ByVal Start As Object = Nothing, Optional ByVal [End] As Object = Nothing) As Range
            Return New Range(_sbBesedilo, If(Start Is Nothing, 0, CInt(Start)), If([End] Is Nothing, _sbBesedilo.Length, CInt([End])))
        End Function

        ''' <summary>Writes the text with the tables in their places; lone paragraph marks become line ends.</summary>
        Public Sub SaveAs(Optional ByVal FileName As Object = Nothing)
            Dim sb As New StringBuilder(_sbBesedilo.ToString())
            For Each objTabela As Table In Tables._aTabele.OrderByDescending(Function(t) t._nMesto)
                sb.Insert(Math.Min(objTabela._nMesto, sb.Length), objTabela._VBesedilo())
            Next
            File.WriteAllText(CStr(FileName), Regex.Replace(sb.ToString(), "\r(?!\n)", vbCrLf), _objKodiranje)
        End Sub

        ''' <summary>The stand-in holds no file open.</summary>
        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing, Optional ByVal OriginalFormat As Object = Nothing, Optional ByVal RouteDocument As Object = Nothing) Implements _Document.Close
        End Sub
    End Class

    Public Class DocumentClass
        Inherits Document
    End Class

    ''' <summary>A stretch of text (Start to End) of a document or of a table cell.</summary>
    Public Class Range
        Private ReadOnly _sb As StringBuilder
        Public Property Start As Integer
        Public Property [End] As Integer
        Public ReadOnly Property Font As New Font
        Public ReadOnly Property ParagraphFormat As New ParagraphFormat

        Friend Sub New(ByVal sb As StringBuilder, ByVal nZacetek As Integer, ByVal nKonec As Integer)
            _sb = sb
            Start = nZacetek
            [End] = nKonec
        End Sub

        Public Property Text As String
            Get
                Return _sb.ToString(Start, [End] - Start)
            End Get
            Set(ByVal v As String)
                _sb.Remove(Start, [End] - Start).Insert(Start, v)
                [End] = Start + v.Length
            End Set
        End Property

        ''' <summary>Puts s before the range, which grows to hold it.</summary>
        Public Sub InsertBefore(ByVal s As String)
            _sb.Insert(Start, s)
            [End] += s.Length
        End Sub

        ''' <summary>Adds a paragraph mark at the end of the range, which grows to hold it.</summary>
        Public Sub InsertParagraphAfter()
            _sb.Insert([End], vbCr)
            [End] += 1
        End Sub

        Public Sub SetRange(ByVal Start As Integer, ByVal [End] As Integer)
            Me.Start = Start
            Me.End = [End]
        End Sub

        Public Function Delete(Optional ByVal Unit As Object = Nothing, Optional ByVal Count As Object = Nothing) As Integer
            Dim n As Integer = [End] - Start
            _sb.Remove(Start, n)
            [End] = Start
            Return n
        End Function
    End Class

    Public Class Font
        Public Property Name As String = "Times New Roman"
        Public Property Size As Single = 12
        Public Property Bold As Integer
    End Class

    Public Class ParagraphFormat
        Public Property Alignment As WdParagraphAlignment
    End Class

    Public Class PageSetup
        Public Property Orientation As WdOrientation
        Public Property LeftMargin As Single = 72
        Public Property RightMargin As Single = 72
        Public Property TopMargin As Single = 72
        Public Property BottomMargin As Single = 72
    End Class

    Public Class Tables
        Private ReadOnly _objDok As Document
        Friend ReadOnly _aTabele As New List(Of Table)

        Friend Sub New(ByVal objDok As Document)
            _objDok = objDok
        End Sub

        ''' <summary>A new empty table of NumRows by NumColumns at the start of Range.</summary>
        Public Function Add(ByVal Range As Range, ByVal NumRows As Integer, ByVal NumColumns As Integer) As Table
            Dim objTabela As New Table(_objDok, Range.Start, NumRows, NumColumns)
            _aTabele.Add(objTabela)
            Return objTabela
        End Function

        ''' <summary>The tables in the order they stand in the document (1-based).</summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As Table
            Get
                Return _aTabele.OrderBy(Function(t) t._nMesto).ElementAt(Index - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _aTabele.Count
            End Get
        End Property
    End Class

    Public Class Table
        Private ReadOnly _objDok As Document
        Friend ReadOnly _nMesto As Integer
        Private ReadOnly _aCelice As Cell(,)
        Public ReadOnly Property Range As Range

        Friend Sub New(ByVal objDok As Document, ByVal nMesto As Integer, ByVal nVrstic As Integer, ByVal nStolpcev As Integer)
            _objDok = objDok
            _nMesto = nMesto
            Range = New Range(objDok._sbBesedilo, nMesto, nMesto)
            ReDim _aCelice(nVrstic - 1, nStolpcev - 1)
            For i As Integer = 0 To nVrstic - 1
                For j As Integer = 0 To nStolpcev - 1
                    _aCelice(i, j) = New Cell
                Next
            Next
        End Sub

        Public Function Cell(ByVal Row As Integer, ByVal Column As Integer) As Cell
            Return _aCelice(Row - 1, Column - 1)
        End Function

        ''' <summary>The rows, cells separated by tabs.</summary>
        Friend Function _VBesedilo() As String
            Dim sb As New StringBuilder
            For i As Integer = 0 To _aCelice.GetLength(0) - 1
                For j As Integer = 0 To _aCelice.GetLength(1) - 1
                    sb.Append(If(j > 0, vbTab, "") & _aCelice(i, j).Range.Text)
                Next
                sb.Append(vbCr)
            Next
            Return sb.ToString()
        End Function
    End Class

    Public Class Cell
        Public ReadOnly Property Range As New Range(New StringBuilder, 0, 0)
    End Class

    ''' <summary>A picture put on the document (kept as given; the saved text does not hold it).</summary>
    Public Class Shape
        Public Property FileName As String
        Public Property Left As Single
        Public Property Top As Single
        Public Property Width As Single
        Public Property Height As Single
        Public Property Anchor As Object
    End Class

    Public Class Shapes
        Public ReadOnly Property Slike As New List(Of Shape)

        Public Function AddPicture(ByVal FileName As String, Optional ByVal LinkToFile As Object = Nothing, Optional ByVal SaveWithDocument As Object = Nothing,
                                   Optional ByVal Left As Object = Nothing, Optional ByVal Top As Object = Nothing, Optional ByVal Width As Object = Nothing,
                                   Optional ByVal Height As Object = Nothing, Optional ByVal Anchor As Object = Nothing) As Shape
            Dim objSlika As New Shape With {.FileName = FileName, .Left = CSng(If(Left, 0)), .Top = CSng(If(Top, 0)), .Width = CSng(If(Width, 0)), .Height = CSng(If(Height, 0)), .Anchor = Anchor}
            Slike.Add(objSlika)
            Return objSlika
        End Function
    End Class

    Public Class Selection
        Private ReadOnly _objDok As Document

        Friend Sub New(ByVal objDok As Document)
            _objDok = objDok
        End Sub

        ''' <summary>The text has no pages here: every place to go to is the start of the document.</summary>
        Public Function [GoTo](Optional ByVal What As Object = Nothing, Optional ByVal Which As Object = Nothing, Optional ByVal Count As Object = Nothing, Optional ByVal Name As Object = Nothing) As Range
            Return _objDok.Range(0, 0)
        End Function
    End Class

    Public Enum WdOrientation
        wdOrientPortrait = 0
        wdOrientLandscape = 1
    End Enum

    Public Enum WdParagraphAlignment
        wdAlignParagraphLeft = 0
        wdAlignParagraphRight = 2
    End Enum

    Public Enum WdGoToItem
        wdGoToPage = 1
    End Enum

    Public Enum WdGoToDirection
        wdGoToAbsolute = 1
    End Enum

    Public Enum WdWrapSideType
        wdWrapBoth = 0
    End Enum

End Namespace
