' Prints the rows held in _objBindingSource1 through one PrintDocument that is kept between calls.
' Tiskaj takes the page count from the "Page" column of the last row. It can show a PrintDialog to
' choose the printer, range and copies. It then sets the orientation and margins, works out
' _nFromPage and _nToPage, sets _nCurrentPage to the first page and calls Print. Pages are drawn
' by the PrintPage handler _PrintDokument_IzpisiTiskalnik.
Option Strict Off

Imports System.Drawing.Printing

Partial Public Class HiBrowsePrint

    Public _objMojDT As DataTable
    ''' <summary>
    ''' Tiskaj moves this source to its last row, so its position changes after every call.
    ''' </summary>
    Public _objBindingSource1 As New BindingSource
    ''' <summary>
    ''' When True, Tiskaj shows a PrintDialog; otherwise it prints at once with _nStCopy copies.
    ''' </summary>
    Public _bVprasaj As Boolean = False
    Public _nCurrentPage As Integer = 1
    Public _nStCopy As Integer = 1
    ''' <summary>
    ''' Only "LEZECE" and "LEZECEA5" turn on landscape; any other value gives portrait when no
    ''' dialog is shown.
    ''' </summary>
    Public _sOrientation As String = "POKONCNO"
    Public _sPaperSize As String = ""
    Public _sTabelaDic As String = ""
    Public _nFontFaktor As Single = 1
    Public _bTopMargine As Boolean = True

    Private _objMojDTRowDRV As DataRowView
    Private _nMaxPage As Integer
    Private _objPrintDialog1 As PrintDialog
    Private _bMenjajScale As Boolean = True
    Private _nCurrentY, _nCurrentX As Single
    'SET VARIABLES FOR PRINTING
    Private ForeColor As Color
    Private BackColor As Color
    ''' <summary>
    ''' Page range printed. For all pages, with a last row of Page 5, it is 1 to 5; for the current
    ''' page, with _nCurrentPage 3, it is 3 to 3.
    ''' </summary>
    Private _nFromPage As Integer = 1
    Private _nToPage As Integer = 1
    Private _nRobLevi As Single = 12
    Private _nRobDesni As Single = 9
    Private _nRobZgoraj As Single = 9
    Private _nRobSpodaj As Single = 9
    ''' <summary>
    ''' Reused across calls, so settings from an earlier call persist; orientation is set on each
    ''' call.
    ''' </summary>
    Private _objPrintDokument As New PrintDocument
    Public _objVrsticaDT As DataTable
    Public _objProgInfDT As DataTable

    Public _objPogForm As PreglediPogoji

    ''' <summary>
    ''' Returns without printing when _objMojDT is Nothing, the source is empty, or the dialog is
    ''' cancelled.
    ''' </summary>
    Public Sub Tiskaj(Optional _sImeTisklanika As String = "")
        Dim nMaxPage As Integer

        Dim _objPrintRange As PrintRange = PrintRange.AllPages
        Dim _nStCopy As Integer = Me._nStCopy

        If Not Me._objMojDT Is Nothing Then
            If Me._objBindingSource1.Count = 0 Then
                Exit Sub
            End If
        Else
            Exit Sub
        End If

        _objPrintDokument.PrintController = New StandardPrintController
        ' The last row's Page value is taken as the highest page number; CInt fails if it is null.
        Me._objBindingSource1.MoveLast()
        Me._objMojDTRowDRV = CType(Me._objBindingSource1.Current, DataRowView)
        nMaxPage = CInt(Me._objMojDTRowDRV.Item("Page"))

        If Me._bVprasaj Then

            Me._objPrintDialog1 = New PrintDialog

            ' Landscape is set before the dialog opens, so the dialog starts in the requested
            ' orientation.
            If Me._sOrientation = "LEZECE" Or Me._sOrientation = "LEZECEA5" Then
                Me._objPrintDialog1.PrinterSettings.DefaultPageSettings.Landscape = True
            End If

            '인쇄 시작 페이지
            Me._objPrintDialog1.PrinterSettings.FromPage = 1
            '인쇄 종료 페이지
            Me._objPrintDialog1.PrinterSettings.ToPage = nMaxPage
            '인쇄 매수
            Me._objPrintDialog1.PrinterSettings.Copies = CShort(Me._nStCopy)
            '현재 페이지 인쇄 사용
            Me._objPrintDialog1.AllowCurrentPage = True
            '일부 페이지 인쇄 지정 사용
            Me._objPrintDialog1.AllowSomePages = True
            ' 도움말 버튼
            Me._objPrintDialog1.ShowHelp = True

            If Me._objPrintDialog1.ShowDialog() = DialogResult.OK Then

                Me._nFromPage = Me._objPrintDialog1.PrinterSettings.FromPage
                Me._nToPage = Me._objPrintDialog1.PrinterSettings.ToPage
                _objPrintRange = Me._objPrintDialog1.PrinterSettings.PrintRange
                _nStCopy = Me._objPrintDialog1.PrinterSettings.Copies

                ' The dialog's settings are passed to the document, including the chosen printer
                ' and copies.
                Me._objPrintDokument.PrinterSettings = Me._objPrintDialog1.PrinterSettings

                Me._objPrintDialog1.Dispose()
                Me._objPrintDialog1 = Nothing
            Else

                Me._objPrintDialog1.Dispose()
                Me._objPrintDialog1 = Nothing

                ' On cancel, _nFromPage and _nToPage keep their values from the previous call.
                Exit Sub

            End If
        Else
            ' With an empty name, the document keeps the printer it already has.
            If Not _sImeTisklanika = "" Then
                Me._objPrintDokument.PrinterSettings.PrinterName = _sImeTisklanika

            End If

            Me._objPrintDokument.PrinterSettings.Copies = CShort(Me._nStCopy)
        End If


        ' When the dialog was shown, other orientation values keep the dialog's choice; without
        ' it, portrait is forced, because the reused document may still be set to landscape.
        If Me._sOrientation = "LEZECE" Or Me._sOrientation = "LEZECEA5" Then
            Me._objPrintDokument.DefaultPageSettings.Landscape = True
        ElseIf Not Me._bVprasaj Then
            Me._objPrintDokument.DefaultPageSettings.Landscape = False
        End If

        Me._objPrintDokument.DefaultPageSettings.Margins.Bottom = 0
        Me._objPrintDokument.DefaultPageSettings.Margins.Left = 0
        Me._objPrintDokument.DefaultPageSettings.Margins.Top = 0
        Me._objPrintDokument.DefaultPageSettings.Margins.Right = 0

        ' Removing the handler before adding it keeps one subscription on the reused document;
        ' otherwise every call would add one more handler.
        RemoveHandler Me._objPrintDokument.PrintPage, AddressOf Me._PrintDokument_IzpisiTiskalnik
        AddHandler Me._objPrintDokument.PrintPage, AddressOf Me._PrintDokument_IzpisiTiskalnik
        ' For PrintRange.SomePages, the From and To values from the dialog stay in place.
        If _objPrintRange = PrintRange.AllPages Then
            Me._nFromPage = 1
            Me._nToPage = nMaxPage
        End If

        If _objPrintRange = PrintRange.CurrentPage Then
            Me._nFromPage = Me._nCurrentPage
            Me._nToPage = Me._nCurrentPage
        End If

        Try
            Me._nCurrentPage = Me._nFromPage

            Me._objPrintDokument.Print()


        Catch ex As Exception
            ' Print errors, such as a bad printer name, are shown through mDic._MojMsg and not
            ' passed on.
            mDic._MojMsg(ex.Message, "NAPAKA", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, "", "")
            Return

        End Try

    End Sub

    Public Sub New()

    End Sub
End Class
