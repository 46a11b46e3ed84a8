' Writes a table of report rows as an RTF file, reopens it in Word to place logo pictures and set
' orientation, then saves it and launches it for the user. _WordRTF walks the DataTable row by
' row, keeping a vertical position in twips that resets at each page change. Text cells are
' measured with a millimetre-based Graphics and handed to _TekstRtf, and rule rows go to _CrtaRtf.
' Picture rows are only collected in the module-level _aLogoTipi array during the walk and
' inserted through Word automation once the RTF file is closed. _TekstRtf_Table and _RtfTekst
' build escaped, formatted text runs, and _MakePropertyValue builds a named property struct
' through a COM service manager.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports Microsoft.Office.Interop
Imports System.Reflection

Partial Module Exporti_KNJ
    '-----------------------------------------------------------------------------------------------
    Private Sub _TekstRtf_Table(ByRef _objFileStrem As StreamWriter, _
                                ByVal _sRtext As String, _
                                ByVal _nRcurrentx As Decimal, _
                                ByVal _nRcurrenty As Decimal, _
                                ByVal _objFont As System.Drawing.Font, _
                                ByVal _nRheight As Decimal, _
                                ByVal _nRwidth As Decimal, _
                                ByVal Rbackcolor As System.Drawing.Color, _
                                ByVal Rforecolor As System.Drawing.Color, _
                                ByVal Ralignment As String, _
                                ByVal xokvir As String)
        Dim sIme, sBold, sItalic, sUnderl, sForeC, sBackC As String
        Dim sFSize, sTmp, sTextAlignment, sPosY, sR As String
        Dim aR() As String

        Try
            ' Text that is Nothing or only whitespace produces no output at all, so no formatting
            ' run is written either.
            If Trim(mDic.JeNul(_sRtext, "")) = "" Then Exit Sub
            ' Escaping comes before any control words are added, so only the user text is escaped.
            _sRtext = _RtfTekst(_sRtext)

            ' These font indexes match the \f0, \f1 and \f2 entries of the font table that
            ' _WordRTF writes in the document header; any other font falls back to f0.
            If UCase(_objFont.Name) = "TIMES NEW ROMAN" Then
                sIme = "f0"
            ElseIf UCase(_objFont.Name) = "ARIAL" Then
                sIme = "f1"
            ElseIf UCase(_objFont.Name) = "COURIER NEW" Then
                sIme = "f2"
            Else
                sIme = "f0"
            End If
            sBold = IIf(_objFont.Bold = True, "\b", "") : sItalic = IIf(_objFont.Italic = True, "\i", "")
            sUnderl = IIf(_objFont.Underline = True, "\ul", "")
            sForeC = "\cf" & _VrniBarvoRTF(Rforecolor, "F") : sBackC = "\cbpat" & _VrniBarvoRTF(Rbackcolor, "B")

            ' RTF \fs is in half-points, and the factor is applied before truncation: an 8 pt font
            ' gives Int(14.8) = 14, written as \fs14.
            sFSize = "\fs" & Int(_objFont.Size * 1.85) & " "
            sPosY = "\posy" & mDic._myRound(_nRcurrenty, 0)

            ' "D" selects right alignment, "C" centred, and anything else, including an empty
            ' string, left.
            If UCase(Ralignment) = "D" Then
                sTextAlignment = "\qr"
            ElseIf UCase(Ralignment) = "C" Then
                sTextAlignment = "\qc"
            Else
                sTextAlignment = "\ql"
            End If
            aR = Split(_sRtext, vbNewLine)
            ' The ß character is written as a space in the output.
            aR(0) = Replace(aR(0), "ß", " ")
            If aR.Length = 1 Then
                _objFileStrem.WriteLine("\plain\" & sIme & sFSize & sForeC & sBackC & sBold & sItalic & sUnderl & sTextAlignment & " " & aR(0))
            Else
                ' Multi-line text is still written as one run: the line breaks are replaced by
                ' spaces, so "a" + newline + "b" becomes "a b".
                aR(0) = Replace(_sRtext, vbNewLine, " ")
                aR(0) = Replace(aR(0), "ß", " ")

                _objFileStrem.WriteLine("\plain\" & sIme & sFSize & sForeC & sBackC & sBold & sItalic & sUnderl & sTextAlignment & " " & aR(0))
                ' A second run with the same formatting and only blank text follows the joined
                ' text.
                _objFileStrem.WriteLine("\plain\" & sIme & sFSize & sForeC & sBackC & sBold & sItalic & sUnderl & sTextAlignment & "  ")
            End If

        Catch ex As Exception
            ' Errors are logged and swallowed, so the caller carries on with the next cell.
            Call HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString, False)
        Finally

        End Try
    End Sub

    ''' <summary>Text for an RTF document: backslashes and braces escaped, so they are not read as control words or groups.</summary>
    Private Function _RtfTekst(ByVal _sTekst As String) As String
        ' Backslashes must be doubled first; if the braces were escaped first, the backslashes
        ' added for them would be doubled again, so "{" would become "\\{" instead of "\{".
        Return Replace(Replace(Replace(_sTekst, "\", "\\"), "{", "\{"), "}", "\}")
    End Function
    '------------------------------------------------------------------------------
    Public Function _MakePropertyValue(ByVal cName, ByVal uValue) As Object
        Dim oServiceManager As Object
        Dim oPropertyValue As Object

        ' A new service manager object is created on every call, and only the property struct it
        ' returns is kept.
        oServiceManager = CreateObject("com.sun.star.ServiceManager") 'it will returns an Object.
        oPropertyValue = oServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
        oPropertyValue.Name = cName
        oPropertyValue.Value = uValue
        ' The caller gets a struct with only Name and Value set, ready to pass in a property
        ' array.
        _MakePropertyValue = oPropertyValue

    End Function
    '------------------------------------------------------------------------------
    Public Sub _WordRTF(ByVal _sIme_RTF As String, _
                ByVal _objDT As DataTable, _
                Optional ByVal _bLezeciList As Boolean = False)
        ' The form is never shown; it only supplies a Graphics object for measuring text, and the
        ' Finally block closes it.
        Dim frm As New System.Windows.Forms.Form
        Dim objFileStrem As StreamWriter
        Dim nRcurrentX, nRcurrentY1, nRcurrentY2 As Decimal

        Dim aR() As String
        Dim sR As String
        Dim lRstran, lRstran1 As Long
        Dim iCntLine As Integer
        Dim xCurrent, yCurrent As Decimal
        Dim _dr As DataRow
        Dim iCnt As Integer
        Dim aP() As String
        Dim fntItem As System.Drawing.Font
        Dim g As System.Drawing.Graphics
        Dim sText As String
        Dim FS As System.Drawing.FontStyle
        Dim sData As SizeF

        Try
            Dim forecolor As System.Drawing.Color
            Dim backcolor As System.Drawing.Color
            Dim yRobg As Decimal
            Dim yRodn As Decimal
            Dim nColWidth As Decimal


            Dim aBarva() As String
            Dim sXR As String

            ' The logo list is module-level, so it is cleared here; otherwise pictures from an
            ' earlier export would be placed again.
            If _aLogoTipi IsNot Nothing Then Erase _aLogoTipi

            ' The top margin defaults to 9 mm and is replaced by the user's ROB_ZGORAJ setting
            ' when one exists; Int drops any fraction. yRodn, 510.3 twips, is the same 9 mm for
            ' the bottom margin.
            yRobg = System.Decimal.Parse(9)
            yRodn = 510.3D

            Using HDua As New HDABase("P", 120)
                ' Only the name of the upper-case function differs between providers; the user
                ' name has its quotes doubled before it goes into the SQL text.
                If AppVars._gsProvider = "SQL" Then
                    HDua._sSQL = "select * from nastavitve where uporabnik='" & Replace(AppVars._gsUporabnik, "'", "''") & "' and UPPER(spremenljivka)='ROB_ZGORAJ'  "
                Else
                    HDua._sSQL = "select * from nastavitve where uporabnik='" & Replace(AppVars._gsUporabnik, "'", "''") & "' and  ucase(spremenljivka)='ROB_ZGORAJ'  "
                End If
                HDua._FillDataReader()
                If HDua._objDataReader.HasRows Then
                    HDua._objDataReader.Read()
                    yRobg = Int(HDua._objDataReader("vrednost"))
                End If
            End Using
            ' 56.7 converts millimetres to twips (1440 per inch / 25.4), so the default 9 mm
            ' becomes 510.3 twips.
            yRobg = yRobg * 56.7
            g = frm.CreateGraphics()
            ' With millimetre units, MeasureString returns sizes in the same units as the CXC
            ' column positions.
            g.PageUnit = System.Drawing.GraphicsUnit.Millimeter


            ' The incoming file name is ignored; the path is always rebuilt from the output folder
            ' and the user name, and any old file is deleted before writing.
            _sIme_RTF = AppVars._gsPotDoIzpisov & "\" & "T_HRTF" & AppVars._gsUporabnik & ".rtf"
            Dim lizbf As New FileInfo(_sIme_RTF)
            If lizbf.Exists Then lizbf.Delete()
            objFileStrem = New StreamWriter(_sIme_RTF, True, System.Text.Encoding.Default)

            ' The paper size 11906 x 16838 twips is A4 (210 x 297 mm at 56.7 twips per mm); the
            ' font table order must stay in step with the f0/f1/f2 mapping used for text runs.
            objFileStrem.WriteLine("{\rtf1\ansi\ansicpg1250\uc1\deff0\deflang1060\deflangfe1060" & "\paperw11906\paperh16838" & "\margt" & mDic._myRound(yRobg, 0) & "\margb" & mDic._myRound(yRodn, 0) & "" _
                                   & "{\fonttbl{\f0\froman\fcharset238\fprq2 Times New Roman CE;}{\f1\fswiss\fcharset238\fprq2 Arial CE;}{\f2\fmodern\fcharset238\fprq1 Courier New CE;}}" _
                                   & "{\colortbl;\red0\green0\blue0;\red0\green0\blue255;\red0\green255\blue255;\red0\green255\blue0;\red255\green0\blue255;\red255\green0\blue0;" _
                                   & "\red255\green255\blue0;\red255\green255\blue255;\red0\green0\blue128;\red0\green128\blue128;\red0\green128\blue0;" _
                                   & "\red128\green0\blue128;\red128\green0\blue0;\red128\green128\blue0;\red128\green128\blue128;\red192\green192\blue192;}" _
                                   & "{\info{\title }{\author }{\keywords }" _
                                   & "{\doccomm " & "Produced by: PsQRFilters V2.11 for QuickReport (www.pragnaan.com)}{\creatim\yr2004\mo3\dy29\hr10\min4}}\viewkind1\paperw11906\paperh16838\margl567\margr567\margt283\margb283\headery0\footery0")
            ' This brace opens the body group; it is closed by the first of the two braces written
            ' after the loop.
            objFileStrem.WriteLine("{")

            lRstran = 0
            If _objDT.Rows.Count > 0 Then
                ' Starting from the first row's page number means no page break is written before
                ' the first page; an empty table skips the loop and leaves an empty document.
                lRstran1 = _objDT.Rows(0)("Page")
            End If
            nRcurrentY1 = yRobg

            For Each _dr In _objDT.Rows
                ' A change of page number emits a page break and sends the position back to the
                ' top margin; rows must therefore arrive grouped by page.
                If _dr("Page") <> lRstran1 Then
                    objFileStrem.WriteLine("\par\pard\page")
                    nRcurrentY1 = yRobg
                    lRstran1 = _dr("Page")
                End If

                If _dr("Col1") = "/LINE/" Then
                    ' The rule runs from CXC1 to CurrentX2 (both in mm) 20 twips below the current
                    ' line, and this row advances by only 1 mm (56.7 twips) instead of by
                    ' MaxHeight.
                    _CrtaRtf(objFileStrem, _dr("CXC1") * 56.7, nRcurrentY1 + 20, _dr("CurrentX2") * 56.7, nRcurrentY1 + 20, iCnt)
                    nRcurrentY1 = nRcurrentY1 + 56.7

                    ' iCnt counts every line drawn, so each call to _CrtaRtf gets a distinct
                    ' number.
                    iCnt = iCnt + 1
                ElseIf _dr("Col1") = "/DLINE/" Then
                    _CrtaRtf(objFileStrem, _dr("CXC1") * 56.7, nRcurrentY1 + 10, _dr("CurrentX2") * 56.7, nRcurrentY1 + 10, iCnt)
                    iCnt = iCnt + 1
                    _CrtaRtf(objFileStrem, _dr("CXC1") * 56.7, nRcurrentY1 + 40, _dr("CurrentX2") * 56.7, nRcurrentY1 + 40, iCnt)
                    iCnt = iCnt + 1
                ElseIf Left(_dr("Col1"), 7) = "/SLIKA/" Then
                    ' The second ;-separated field is the logo name, used later both as the file
                    ' name in the output folder and as the key for loading the image.
                    aP = Split(_dr("Col1"), ";")
                    If nRcurrentY1 = 0 Then
                        nRcurrentY1 = 56.7D
                    End If
                    If _aLogoTipi Is Nothing Then
                        ReDim _aLogoTipi(0)
                    Else
                        ReDim Preserve _aLogoTipi(UBound(_aLogoTipi) + 1)
                    End If
                    _aLogoTipi(UBound(_aLogoTipi)) = New _cLogoTipi
                    With _aLogoTipi(UBound(_aLogoTipi))
                        ._sPotDoLogotipa = aP(1)
                        ' Twips divided by 20 give points, the unit Word shapes use: CXC1 = 10 mm
                        ' gives 567 twips, which is 28.35 pt.
                        ._xCurrent = _dr("CXC1") * 56.7 / 20
                        ._yCurrent = nRcurrentY1 / 20
                        ._nWidth = _dr("CurrentX2") * 56.7 / 20
                        ._nHeight = _dr("MaxHeight") * 56.7 / 20
                        ._nStran = _dr("Page")
                    End With
                Else
                    For iCntLine = 1 To _dr("MaxCol")
                        ' FontC holds "name;size;bold;italic;underline". An empty entry reuses the
                        ' font from the previous cell, even one from an earlier row, so each cell
                        ' inherits the last font set.
                        If _dr("FontC" & iCntLine).ToString <> "" Then
                            aR = Split(_dr("FontC" & iCntLine), ";")
                            FS = Nothing
                            If aR(2) = "True" Then
                                FS = FS Or System.Drawing.FontStyle.Bold
                            End If
                            If aR(3) = "True" Then
                                FS = FS Or System.Drawing.FontStyle.Italic
                            End If
                            If aR(4) = "True" Then
                                FS = FS Or System.Drawing.FontStyle.Underline
                            End If
                            If fntItem IsNot Nothing Then fntItem.Dispose()
                            fntItem = New System.Drawing.Font(aR(0), CSng(aR(1)), FS)
                        End If


                        sText = _dr("Col" & iCntLine).ToString

                        ' The measured width in mm is padded by 10% for every alignment.
                        sData = g.MeasureString(sText, fntItem)

                        If _dr("PorC" & iCntLine).ToString = "D" Then
                            ' For right alignment CXC is the right edge: CXC = 100 mm with a 20 mm
                            ' text gives (100 - 22) * 56.7 = 4422.6 twips.
                            nRcurrentX = (_dr("CXC" & iCntLine) - (1.1 * sData.Width)) * 56.7
                            nColWidth = (sData.Width * 1.1 * 56.7)
                        ElseIf _dr("PorC" & iCntLine).ToString = "C" Then
                            ' For centring, the padded text is centred on CXC.
                            nRcurrentX = (_dr("CXC" & iCntLine) - (1.1 * sData.Width / 2)) * 56.7
                            nRcurrentX = (_dr("CXC" & iCntLine) - (1.1 * sData.Width / 2)) * 56.7
                            nColWidth = (sData.Width * 1.1 * 56.7)
                        Else
                            nRcurrentX = _dr("CXC" & iCntLine) * 56.7
                            nRcurrentX = _dr("CXC" & iCntLine) * 56.7
                            nColWidth = (1.1 * sData.Width * 56.7)
                        End If

                        forecolor = System.Drawing.Color.Black
                        backcolor = System.Drawing.Color.White

                        ' The current position is saved so the Courier New 8 pt shift of 10 twips
                        ' upward applies only to this cell and is undone after the call.
                        nRcurrentY2 = nRcurrentY1

                        If fntItem.Name = "Courier New" Then
                            If Int(fntItem.Size) = 8 Then
                                nRcurrentY1 -= 10
                            End If
                        End If

                        Call _TekstRtf(objFileStrem, sText, nRcurrentX, nRcurrentY1, fntItem, mDic.JeNul(_dr("MaxHeight") * 56.7, 0), nColWidth, backcolor, forecolor, _dr("PorC" & iCntLine).ToString, "")

                        nRcurrentY1 = nRcurrentY2

                    Next
                End If
                If _dr("Col1") = "/LINE/" Then
                    nRcurrentY1 = nRcurrentY1
                Else
                    ' Each non-rule row moves down by its MaxHeight in mm, converted to twips.
                    nRcurrentY1 += (_dr("MaxHeight") * 56.7)
                End If
            Next

            ' The two braces close the body group and then the \rtf1 group, in that order.
            objFileStrem.Write("}")
            objFileStrem.Write("}")
            objFileStrem.Close()

            Dim oWordApp As Word.Application = CreateObject("Word.Application")
            ' The finished RTF file is passed to Documents.Add, so pictures are added to the new
            ' document it creates rather than to the file itself.
            oWordApp.Documents.Add(_sIme_RTF)

            Dim i As Integer
            If _aLogoTipi IsNot Nothing Then
                For i = 0 To UBound(_aLogoTipi)
                    ' Each logo file is deleted and written again from the image source, so the
                    ' picture placed reflects the current image.
                    If System.IO.File.Exists(AppVars._gsPotDoIzpisov & "\" & _aLogoTipi(i)._sPotDoLogotipa) = True Then
                        System.IO.File.Delete(AppVars._gsPotDoIzpisov & "\" & _aLogoTipi(i)._sPotDoLogotipa)
                    End If

                    Dim mybitmap As System.Drawing.Image = HiBrowseModul._VrniSlikoFromLogotipi(_aLogoTipi(i)._sPotDoLogotipa, False)
                    mybitmap.Save(AppVars._gsPotDoIzpisov & "\" & _aLogoTipi(i)._sPotDoLogotipa)
                    mybitmap.Dispose()
                    mybitmap = Nothing

                    ' The shape is anchored to the range that Selection.GoTo returns for the
                    ' stored page number, with the position and size in points worked out during
                    ' the row walk.
                    oWordApp.ActiveDocument.Shapes.AddPicture(AppVars._gsPotDoIzpisov & "\" & _aLogoTipi(i)._sPotDoLogotipa, _
                                                               True, True, _aLogoTipi(i)._xCurrent, _aLogoTipi(i)._yCurrent, _aLogoTipi(i)._nWidth, _aLogoTipi(i)._nHeight, _
                                                               oWordApp.Selection.GoTo(Word.WdGoToItem.wdGoToPage, Word.WdGoToDirection.wdGoToAbsolute, _aLogoTipi(i)._nStran))
                Next
            End If

            ' Landscape orientation is set only after the content and pictures are in place.
            If _bLezeciList = True Then
                oWordApp.ActiveDocument.PageSetup.Orientation = Microsoft.Office.Interop.Word.WdOrientation.wdOrientLandscape
            End If

            ' The document is saved over the original RTF path, so the launched file includes the
            ' pictures and orientation.
            oWordApp.ActiveDocument.SaveAs(_sIme_RTF)
            oWordApp.ScreenUpdating = True
            ' The casts to _Document and _Application pick the Close and Quit methods rather than
            ' the events with the same names.
            CType(oWordApp.ActiveDocument, Word._Document).Close()
            CType(oWordApp, Word._Application).Quit()

            Dim proc As Process = New Process      'Defining a Process 
            ' The saved file is started as a process so it opens for the user to view.
            proc.StartInfo.FileName = _sIme_RTF    'Setting the process start information 
            proc.Start()                           'Starting the process 
            proc.Dispose()
            proc = Nothing

        Catch ex As System.IO.IOException
            ' An IOException is taken to mean the output file is still open elsewhere, and the
            ' user is asked to close it and export again.
            mDic._MojMsg("Datoteko " & _sIme_RTF & " imaš odprto! Zapri datoteko in ponovno exportiraj podatke v WORD!", "Opozorilo!", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand, System.Windows.Forms.MessageBoxDefaultButton.Button1, "", "")
        Catch ex As Exception
            Call HLovilecNapak._HisLog(ex.Message & "/" & ex.ToString, False)
        Finally
            ' The font, writer and Graphics are released here on every path, including after an
            ' exception partway through the row walk.
            If fntItem IsNot Nothing Then fntItem.Dispose()
            fntItem = Nothing
            If objFileStrem IsNot Nothing Then objFileStrem.Dispose()
            If g IsNot Nothing Then g.Dispose()
            g = Nothing
            FS = Nothing
            sData = Nothing

            'Close the window once it is finished. 
            frm.Close()
            frm.Dispose()
            frm = Nothing
        End Try

    End Sub
    '-----------------------------------------------------------------------------------------------
End Module
