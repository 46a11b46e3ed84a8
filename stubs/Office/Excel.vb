' Stand-in for Microsoft Excel (Microsoft.Office.Interop.Excel): a plain host of workbooks with
' the types, members and enums the program calls (Exporti_KNJ). It keeps what the code puts in
' its cells, ranges, page setup and charts; Workbook.SaveAs writes every worksheet's cells to the
' named file as an HTML table (a form Excel and LibreOffice open as a sheet). CreateObject finds
' it by its ProgId "Excel.Application".
Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Text

Namespace Global.Microsoft.Office.Interop.Excel

    <ProgId("Excel.Application")>
    Public Class Application
        Public Property Visible As Boolean
        Public Property ScreenUpdating As Boolean = True
        Public Property DisplayAlerts As Boolean = True
        Public Property UserControl As Boolean
        Public ReadOnly Property Workbooks As New Workbooks(Me)
        Public Property ActiveWorkbook As Workbook

        ''' <summary>The stand-in has no window.</summary>
        Public ReadOnly Property Hwnd As Integer = 0

        ''' <summary>
        ''' Only forgets the active workbook, so every workbook stays in Workbooks and nothing is
        ''' closed. In Excel, Quit ends the application.
        ''' </summary>
        Public Sub Quit()
            ActiveWorkbook = Nothing
        End Sub

        Public Function InchesToPoints(ByVal Inches As Double) As Double
            Return Inches * 72
        End Function

        Public ReadOnly Property Sheets As Sheets
            Get
                Return ActiveWorkbook.Sheets
            End Get
        End Property

        Public ReadOnly Property Charts As Sheets
            Get
                Return ActiveWorkbook.Charts
            End Get
        End Property

        Public ReadOnly Property ActiveChart As Chart
            Get
                Return TryCast(ActiveWorkbook.ActiveSheet, Chart)
            End Get
        End Property

        ''' <summary>The block from Cell1 to Cell2 (ranges or addresses) on Cell1's sheet, or on the active sheet.</summary>
        Public Function Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            Dim objList As Worksheet = If(TypeOf Cell1 Is Range, DirectCast(Cell1, Range).Worksheet, DirectCast(ActiveWorkbook.ActiveSheet, Worksheet))
            Return objList.Range(Cell1, Cell2)
        End Function
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Workbooks
        Private ReadOnly _objApp As Application
        Private ReadOnly _aKnjige As New List(Of Workbook)

        Friend Sub New(ByVal objApp As Application)
            _objApp = objApp
        End Sub

        ''' <summary>A new workbook with one worksheet, which becomes the active one.</summary>
        Public Function Add(Optional ByVal Template As Object = Nothing) As Workbook
            Dim objKnjiga As New Workbook(_objApp, "Book" & (_aKnjige.Count + 1))
            _aKnjige.Add(objKnjiga)
            _objApp.ActiveWorkbook = objKnjiga
            Return objKnjiga
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _aKnjige.Count
            End Get
        End Property
    End Class

    Public Class Workbook
        Public ReadOnly Property Application As Application
        Public Property FullName As String
        Public Property ActiveSheet As Object
        Public ReadOnly Property VBProject As New Global.VBIDE.VBProject
        ''' <summary>Worksheets and chart sheets in their order.</summary>
        Friend ReadOnly _aListi As New List(Of Object)

        Friend Sub New(ByVal objApp As Application, ByVal sIme As String)
            Application = objApp
            FullName = sIme
            Worksheets.Add()
        End Sub

        Public ReadOnly Property Sheets As Sheets
            Get
                Return New Sheets(Me, GetType(Object))
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return New Sheets(Me, GetType(Worksheet))
            End Get
        End Property

        Public ReadOnly Property Charts As Sheets
            Get
                Return New Sheets(Me, GetType(Chart))
            End Get
        End Property

        ''' <summary>Writes the worksheets' cells to Filename; with no extension ".xls" is added, and FullName becomes the path.</summary>
        Public Sub SaveAs(Optional ByVal Filename As Object = Nothing, Optional ByVal FileFormat As Object = Nothing)
            ' FileFormat is ignored, so the file is always an HTML table whatever its extension.
            ' Excel writes the format asked for; xlExcel8 is the 97–2003 binary workbook. Fonts,
            ' borders, page setup, page breaks and chart sheets are not written here.
            If Filename IsNot Nothing Then FullName = If(Path.HasExtension(CStr(Filename)), CStr(Filename), Filename & ".xls")
            Dim sb As New StringBuilder("<html><head><meta charset=""utf-8""></head><body>" & vbCrLf)
            For Each objList As Worksheet In _aListi.OfType(Of Worksheet)()
                sb.Append(objList._VHtml())
            Next
            ' An existing file is overwritten without asking, whatever DisplayAlerts holds. Excel
            ' asks first while DisplayAlerts is True.
            File.WriteAllText(FullName, sb.Append("</body></html>" & vbCrLf).ToString())
        End Sub

        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing, Optional ByVal Filename As Object = Nothing)
            ' After closing, the workbook stays in Workbooks and remains ActiveWorkbook, unlike
            ' Excel, which removes it. With SaveChanges left out, nothing is saved and no prompt
            ' appears.
            If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then SaveAs(Filename)
        End Sub
    End Class

    ''' <summary>The sheets of a workbook of one kind (Worksheet, Chart, or both for Object), by number (1-based) or name.</summary>
    Public Class Sheets
        Private ReadOnly _objKnjiga As Workbook
        Private ReadOnly _tVrsta As Type

        Friend Sub New(ByVal objKnjiga As Workbook, ByVal tVrsta As Type)
            _objKnjiga = objKnjiga
            _tVrsta = tVrsta
        End Sub

        Private ReadOnly Property Seznam As List(Of Object)
            Get
                Return _objKnjiga._aListi.Where(Function(o) _tVrsta.IsInstanceOfType(o)).ToList()
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Object
            Get
                If TypeOf Index Is String Then Return Seznam.First(Function(o) String.Equals(CallByName(o, "Name", CallType.Get), Index, StringComparison.OrdinalIgnoreCase))
                Return Seznam(CInt(Index) - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Seznam.Count
            End Get
        End Property

        ''' <summary>A new sheet of this kind (a worksheet for Sheets), put before the active sheet and made active.</summary>
        Public Function Add(Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing) As Object
            Dim objNov As Object
            If _tVrsta Is GetType(Chart) Then
                objNov = New Chart(_objKnjiga, "Chart" & (Count + 1))
            Else
                objNov = New Worksheet(_objKnjiga, "Sheet" & (_objKnjiga.Worksheets.Count + 1))
            End If
            Dim i As Integer = _objKnjiga._aListi.IndexOf(_objKnjiga.ActiveSheet)
            ' Before and After are ignored, so the new sheet always goes in front of the active
            ' sheet. Excel places it next to the sheet passed.
            _objKnjiga._aListi.Insert(Math.Max(i, 0), objNov)
            _objKnjiga.ActiveSheet = objNov
            Return objNov
        End Function
    End Class

    Public Class Worksheet
        Public Property Name As String
        Public ReadOnly Property Parent As Workbook
        Public ReadOnly Property PageSetup As New PageSetup
        Public ReadOnly Property HPageBreaks As New HPageBreaks
        ''' <summary>Every range handed out, by its address, so what is put in it stays.</summary>
        Private ReadOnly _aObmocja As New Dictionary(Of String, Range)

        Friend Sub New(ByVal objKnjiga As Workbook, ByVal sIme As String)
            Parent = objKnjiga
            Name = sIme
        End Sub

        Public ReadOnly Property Cells As Range
            Get
                Return _VObmocje(1, 1, 1048576, 16384)
            End Get
        End Property

        ''' <summary>Cell1 is an address ("A1", "B3:B7", "5:5") or a range; with Cell2 the block spans both.</summary>
        Public Function Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            Dim a As Integer() = _Naslov(Cell1)
            If Cell2 Is Nothing OrElse TypeOf Cell2 Is System.Reflection.Missing Then Return _VObmocje(a(0), a(1), a(2), a(3))
            Dim b As Integer() = _Naslov(Cell2)
            Return _VObmocje(Math.Min(a(0), b(0)), Math.Min(a(1), b(1)), Math.Max(a(2), b(2)), Math.Max(a(3), b(3)))
        End Function

        ''' <summary>Row1, column1, row2, column2 of a range or an A1-style address.</summary>
        Private Function _Naslov(ByVal o As Object) As Integer()
            If TypeOf o Is Range Then
                Dim r As Range = DirectCast(o, Range)
                Return New Integer() {r._nVrstica1, r._nStolpec1, r._nVrstica2, r._nStolpec2}
            End If
            Dim aDeli As String() = CStr(o).Replace("$", "").ToUpper().Split(":"c)
            Dim a1 As Integer() = _Celica(aDeli(0)), a2 As Integer() = _Celica(aDeli(aDeli.Length - 1))
            Return New Integer() {If(a1(0) = 0, 1, a1(0)), If(a1(1) = 0, 1, a1(1)), If(a2(0) = 0, 1048576, a2(0)), If(a2(1) = 0, 16384, a2(1))}
        End Function

        ''' <summary>"B3" gives {3, 2}; a part without row or column gives 0 there.</summary>
        Private Shared Function _Celica(ByVal s As String) As Integer()
            Dim nStolpec As Integer = 0, i As Integer = 0
            While i < s.Length AndAlso Char.IsLetter(s(i))
                nStolpec = nStolpec * 26 + (AscW(s(i)) - 64)
                i += 1
            End While
            Return New Integer() {If(i < s.Length, CInt(s.Substring(i)), 0), nStolpec}
        End Function

        Friend Function _VObmocje(ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer) As Range
            Dim sKljuc As String = r1 & "," & c1 & ":" & r2 & "," & c2
            If Not _aObmocja.ContainsKey(sKljuc) Then _aObmocja(sKljuc) = New Range(Me, r1, c1, r2, c2)
            Return _aObmocja(sKljuc)
        End Function

        ''' <summary>Pastes the clipboard at the selected cell; a picture is not kept (the saved file holds the cells).</summary>
        Public Sub Paste(Optional ByVal Destination As Object = Nothing, Optional ByVal Link As Object = Nothing)
        End Sub

        Public Sub [Select](Optional ByVal Replace As Object = Nothing)
            Parent.ActiveSheet = Me
        End Sub

        Public Sub Activate()
            Parent.ActiveSheet = Me
        End Sub

        ''' <summary>The sheet's cells with a value, as an HTML table, from A1 to the last row and column used.</summary>
        Friend Function _VHtml() As String
            ' Only single-cell ranges are read, so a value set on a multi-cell range such as
            ' "A1:B2" is never saved. In Excel, setting Value on such a range fills every cell in
            ' it.
            Dim aCelice = _aObmocja.Values.Where(Function(r) r._nVrstica1 = r._nVrstica2 AndAlso r._nStolpec1 = r._nStolpec2 AndAlso r.Value IsNot Nothing).ToDictionary(Function(r) r._nVrstica1 & "," & r._nStolpec1)
            Dim nVrstic As Integer = aCelice.Values.Select(Function(r) r._nVrstica1).DefaultIfEmpty(0).Max()
            Dim nStolpcev As Integer = aCelice.Values.Select(Function(r) r._nStolpec1).DefaultIfEmpty(0).Max()
            Dim sb As New StringBuilder("<table name=""" & WebUtility.HtmlEncode(Name) & """>" & vbCrLf)
            For i As Integer = 1 To nVrstic
                sb.Append("<tr>")
                For j As Integer = 1 To nStolpcev
                    sb.Append("<td>" & If(aCelice.ContainsKey(i & "," & j), WebUtility.HtmlEncode(aCelice(i & "," & j).Value.ToString()), "") & "</td>")
                Next
                sb.Append("</tr>" & vbCrLf)
            Next
            Return sb.Append("</table>" & vbCrLf).ToString()
        End Function
    End Class

    ''' <summary>A block of cells, from (_nVrstica1, _nStolpec1) to (_nVrstica2, _nStolpec2).</summary>
    Public Class Range
        Public ReadOnly Property Worksheet As Worksheet
        Friend ReadOnly _nVrstica1, _nStolpec1, _nVrstica2, _nStolpec2 As Integer
        Private _oVrednost As Object
        Public Property NumberFormat As Object
        Public Property WrapText As Object
        Public Property RowHeight As Object = 15.0
        Public Property ColumnWidth As Object = 8.43
        Public ReadOnly Property Font As New Font
        Private ReadOnly _aRobovi As New Dictionary(Of XlBordersIndex, Border)

        Friend Sub New(ByVal objList As Worksheet, ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer)
            Worksheet = objList
            _nVrstica1 = r1 : _nStolpec1 = c1 : _nVrstica2 = r2 : _nStolpec2 = c2
        End Sub

        ''' <summary>The cell at RowIndex, ColumnIndex counted from the range's top left cell (1-based).</summary>
        Default Public ReadOnly Property Item(ByVal RowIndex As Object, Optional ByVal ColumnIndex As Object = Nothing) As Range
            Get
                ' With ColumnIndex left out, the index is taken as a row in the first column. In
                ' Excel, a single index counts through the range's cells left to right, then down.
                Dim r As Integer = _nVrstica1 + CInt(RowIndex) - 1, c As Integer = _nStolpec1 + CInt(If(ColumnIndex, 1)) - 1
                Return Worksheet._VObmocje(r, c, r, c)
            End Get
        End Property

        ''' <summary>A leading apostrophe only marks text, as in Excel: it is not part of the value.</summary>
        Public Property Value As Object
            Get
                Return _oVrednost
            End Get
            Set(ByVal v As Object)
                If TypeOf v Is String AndAlso CStr(v).StartsWith("'") Then v = CStr(v).Substring(1)
                _oVrednost = v
            End Set
        End Property

        ''' <summary>A constant formula is the cell's value.</summary>
        Public Property FormulaR1C1 As Object
            Get
                Return Value
            End Get
            Set(ByVal v As Object)
                ' The text is stored as it is and never evaluated, so a formula such as "=R1C1+1"
                ' is saved as that text rather than its result.
                Value = v
            End Set
        End Property

        Public ReadOnly Property Borders(ByVal Index As XlBordersIndex) As Border
            Get
                If Not _aRobovi.ContainsKey(Index) Then _aRobovi(Index) = New Border
                Return _aRobovi(Index)
            End Get
        End Property

        Public Sub [Select]()
            Worksheet.Activate()
        End Sub
    End Class

    Public Class Font
        Public Property Name As Object = "Calibri"
        Public Property Size As Object = 11.0
        Public Property Bold As Object = False
        Public Property Italic As Object = False
        Public Property Underline As Object = False
    End Class

    Public Class Border
        Public Property LineStyle As Object
        Public Property Weight As Object
    End Class

    Public Class PageSetup
        Public Property LeftMargin As Double
        Public Property RightMargin As Double
        Public Property TopMargin As Double
        Public Property BottomMargin As Double
        Public Property HeaderMargin As Double
        Public Property FooterMargin As Double
        Public Property Orientation As XlPageOrientation = XlPageOrientation.xlPortrait
        Public Property Draft As Boolean
        Public Property PaperSize As XlPaperSize = XlPaperSize.xlPaperA4
    End Class

    ''' <summary>The rows a page break is put above.</summary>
    Public Class HPageBreaks
        Public ReadOnly Property Pred As New List(Of Range)

        Public Function Add(ByVal Before As Object) As Object
            Pred.Add(DirectCast(Before, Range))
            Return Before
        End Function
    End Class

    ''' <summary>A chart sheet: its type, source data, axes, series and title as the code sets them.</summary>
    Public Class Chart
        Public Property Name As String
        Public ReadOnly Property Parent As Workbook
        Public Property ChartType As XlChartType
        Public Property PlotBy As Object
        Public Property Source As Range
        Public Property HasTitle As Boolean
        Public Property HasDataTable As Boolean
        Public ReadOnly Property ChartTitle As New ChartTitle
        Public ReadOnly Property PlotArea As New PlotArea
        Public ReadOnly Property DataTable As New DataTable
        Public ReadOnly Property Legend As New Legend
        Private ReadOnly _aOsi As New Dictionary(Of String, Axis)
        Private ReadOnly _aSerije As New List(Of Series)

        Friend Sub New(ByVal objKnjiga As Workbook, ByVal sIme As String)
            Parent = objKnjiga
            Name = sIme
        End Sub

        ''' <summary>Takes the data from Source: one series per column (xlColumns) or per row.</summary>
        Public Sub SetSourceData(ByVal Source As Range, Optional ByVal PlotBy As Object = Nothing)
            Me.Source = Source
            If PlotBy IsNot Nothing Then Me.PlotBy = PlotBy
            _aSerije.Clear()
            Dim nSerij As Integer = If(Me.PlotBy IsNot Nothing AndAlso CInt(Me.PlotBy) = XlRowCol.xlRows, Source._nVrstica2 - Source._nVrstica1, Source._nStolpec2 - Source._nStolpec1) + 1
            For i As Integer = 1 To nSerij
                _aSerije.Add(New Series)
            Next
        End Sub

        Public Function Axes(Optional ByVal Type As Object = Nothing, Optional ByVal AxisGroup As Object = Nothing) As Axis
            Dim sKljuc As String = Type & "," & AxisGroup
            If Not _aOsi.ContainsKey(sKljuc) Then _aOsi(sKljuc) = New Axis
            Return _aOsi(sKljuc)
        End Function

        Public Function SeriesCollection(Optional ByVal Index As Object = Nothing) As Series
            Return _aSerije(CInt(Index) - 1)
        End Function

        ''' <summary>The chart stays a sheet of its own (xlLocationAsNewSheet) in this stand-in.</summary>
        Public Function Location(ByVal Where As XlChartLocation, Optional ByVal Name As Object = Nothing) As Chart
            If Name IsNot Nothing Then Me.Name = CStr(Name)
            Return Me
        End Function

        Public Sub Activate()
            Parent.ActiveSheet = Me
        End Sub
    End Class

    Public Class Series
        Public Property XValues As Object
    End Class

    Public Class Axis
        Public Property CategoryType As XlCategoryType
    End Class

    Public Class ChartTitle
        Public Property Text As String
    End Class

    Public Class PlotArea
        Public Sub [Select]()
        End Sub
    End Class

    Public Class DataTable
        Public Property ShowLegendKey As Boolean
    End Class

    Public Class Legend
        Public Property Deleted As Boolean

        Public Sub Delete()
            Deleted = True
        End Sub
    End Class

    Public Enum XlFileFormat
        xlExcel8 = 56
    End Enum

    Public Enum XlPageOrientation
        xlPortrait = 1
        xlLandscape = 2
    End Enum

    Public Enum XlPaperSize
        xlPaperA4 = 9
    End Enum

    Public Enum XlBordersIndex
        xlEdgeBottom = 9
    End Enum

    Public Enum XlLineStyle
        xlContinuous = 1
        xlDouble = -4119
    End Enum

    Public Enum XlBorderWeight
        xlThin = 2
        xlThick = 4
    End Enum

    Public Enum XlChartType
        xl3DColumnClustered = 54
    End Enum

    Public Enum XlRowCol
        xlRows = 1
        xlColumns = 2
    End Enum

    Public Enum XlAxisType
        xlCategory = 1
    End Enum

    Public Enum XlAxisGroup
        xlPrimary = 1
    End Enum

    Public Enum XlCategoryType
        xlCategoryScale = 2
    End Enum

    Public Enum XlChartLocation
        xlLocationAsNewSheet = 1
    End Enum

End Namespace
