''' <summary>
''' The main window. Its menu comes from the MENU table (mDic._NaloziMeni); a menu item's Tag is
''' its MENU.IME, and _IzvediMeni starts the job that name stands for.
''' </summary>
Public Class MDIParent

    Private Sub MDIParent_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Shows the data-entry year before the menu is built.
        ToolStripLabel1.Text = "Leto za vnos podatkov:" & AppVars._gsLetoGK
        ' The menu items must exist before the loop below, because the loop attaches click
        ' handlers only to items already in MenuStrip.
        mDic._NaloziMeni(Me)
        For Each objItem As ToolStripItem In MenuStrip.Items
            _PoveziMeni(objItem)
        Next
    End Sub

    ''' <summary>
    ''' Walks the menu tree recursively. Only items with no drop-down children get _Meni_Click, so
    ''' parent items just open their submenus. Separators and other non-menu items are skipped.
    ''' </summary>
    Private Sub _PoveziMeni(ByVal objItem As ToolStripItem)
        Dim objMeni As ToolStripMenuItem = TryCast(objItem, ToolStripMenuItem)
        If objMeni Is Nothing Then Exit Sub
        If objMeni.DropDownItems.Count = 0 Then
            AddHandler objMeni.Click, AddressOf _Meni_Click
        Else
            For Each objPod As ToolStripItem In objMeni.DropDownItems
                _PoveziMeni(objPod)
            Next
        End If
    End Sub

    Private Sub _Meni_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Any exception from the started job is logged and shown here, so a failing job does not
        ' end the program.
        Try
            _IzvediMeni(JeNul(CType(sender, ToolStripItem).Tag, "").ToString)
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.ToString, False)
            mDic._MojMsg(ex.Message, "Napaka", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    ''' <summary>Starts the job of the menu item whose MENU.IME is _sIme.</summary>
    Public Sub _IzvediMeni(ByVal _sIme As String)
        ' Matching uses the uppercased name, so the case of MENU.IME does not matter. The callees
        ' still receive _sIme as written, except for the TECAJ pair, which gets it uppercased.
        Select Case _sIme.ToUpper
            ' An item with an empty tag does nothing.
            Case "" : Exit Sub
            Case "PARSKE" : Knjigovodstvo._Parske()
            Case "PRENOSNL_NET" : Knjigovodstvo._PrenosNL_NET()
            Case "AVTZAPIRANJE" : Knjigovodstvo._AVTZAPIRANJE()
            Case "PRENOSNL_DRUGABAZA" : Knjigovodstvo._PrenosNL_DRUGABAZA()
            Case "ZAMENJAJTEMELJ" : Knjigovodstvo._ZamenjajTemelj()
            Case "UPORABNIK" : Knjigovodstvo._Uporabnik()
            Case "NASTAVITVEUPORABNIKA" : mDic._AZUR_NASTAVITEV(_sIme, "OFFICE")
            Case "VIRMANI" : Knjigovodstvo._VIRMANI()
            Case "KOMPENZACIJE" : Knjigovodstvo._KOMPENZACIJE()
            ' The database name comes from part 1 of _gsBaza, uppercased and with "DATABASE="
            ' removed. For example, "Database=Firma1" becomes "FIRMA1". If _gsBaza has no ";",
            ' indexing throws and _Meni_Click reports the error.
            Case "KREIRAJBAZOOS" : MFunkcijeOS._KreirajBazoOS(AppVars._gsBaza.Split(";"c)(1).ToUpper.Replace("DATABASE=", ""))
            Case "NADGRADNJABAZEOS" : MFunkcijeOS._NadgradnjaBazeOS()
            Case "REINDEXIRAJ" : MFunkcijeOS.Reindexiraj()
            Case "OS_OBRACUNAM" : MFunkcijeOS.OS_OBRACUNAM(_sIme)
            Case "OS_ZAKLJUCILETO" : MFunkcijeOS._OS_ZakljuciLeto()
            Case "NASTAVITVE_PROGRAMA" : MFunkcijeOS._Nastavitve_programa()
            Case "IZBIRALETA" : MFunkcijeOS._IzbiraLeta()
            Case "IZPISNALEPK" : MFunkcijeOS._IzpisNalepk()
            Case "UVOZI_IZ_MDB" : MFunkcijeOS.UVOZI_IZ_MDB()
            Case "UVOZOS" : Dim f As New uvozOSfrm : f.MdiParent = Me : f.Show()
            Case "PRODAJAGRAFI" : Grafi._ProdajaGrafi("P_PRODAJEGRAF")
            Case "ZALOGAGRAFI" : Grafi._ZalogaGrafi("ZALOGAGRAF")
            Case "NABAVAGRAFI" : Grafi._NabavaGrafi("P_PREJEMMOPT")
            Case "GRAFIKNJ" : Grafi._GrafiKnj("P_KNJGRAF")
            Case "TECAJ", "CS_TECAJCARINSKI" : mDic._Tecaj(_sIme.ToUpper, New KeyEventArgs(Keys.F3))
            Case "TECAJIINTERNET" : mDic._TecajiINTERNET()
            Case "POMOC" : mDic._Pomoc("TDE", Me.Name, "")
            Case "NADGRADI" : Nadgradi._Nadgradi()
            Case "FIFO" : Ostalo._TDEFifo()
            Case "PLACE" : Ostalo.od_KlicFormePlaceSplosna("PLACE")
            Case "SHRANIDATOTEKO" : ExportFileSQL_KNJ._ShraniDatotekoNaServer("", "")
            Case "ZIP"
                Dim dlgDatoteke As New OpenFileDialog With {.Multiselect = True, .Title = "Datoteke za arhiv"}
                Dim dlgArhiv As New SaveFileDialog With {.Filter = "Zip|*.zip", .Title = "Arhiv"}
                ' AndAlso opens the save dialog only after files were chosen. Forward slashes in
                ' the chosen paths become backslashes before compressing.
                If dlgDatoteke.ShowDialog = DialogResult.OK AndAlso dlgArhiv.ShowDialog = DialogResult.OK Then ZipIxdero.Compress(dlgDatoteke.FileNames.Select(Function(f) f.Replace("/", "\")).ToArray, dlgArhiv.FileName)
            Case "UNZIP"
                Dim dlgArhiv As New OpenFileDialog With {.Filter = "Zip|*.zip", .Title = "Arhiv"}
                Dim dlgMapa As New FolderBrowserDialog
                ' A trailing "\" is added so the target is passed as a folder path.
                If dlgArhiv.ShowDialog = DialogResult.OK AndAlso dlgMapa.ShowDialog = DialogResult.OK Then ZipIxdero.Uncompress(dlgArhiv.FileName, dlgMapa.SelectedPath & "\")
            Case Else
                ' Any name not listed above is routed by prefix. Names starting with P_ open a
                ' procedure review, and every other name opens a code-list form that uses the name
                ' as both its table and its dictionary name.
                If _sIme.ToUpper.StartsWith("P_") Then
                    PreglediProcedure._pregled(_sIme)
                Else
                    Dim objSifrant As New SifrantF3Parcialno
                    objSifrant._sSifrant = _sIme
                    objSifrant._sSifrantDIC = _sIme
                    ' Only STRANKE sets _sImeSifre, to its SIFRA column.
                    If _sIme.ToUpper = "STRANKE" Then objSifrant._sImeSifre = "SIFRA"
                    objSifrant.MdiParent = Me
                    objSifrant.Show()
                End If
        End Select
    End Sub
End Class
