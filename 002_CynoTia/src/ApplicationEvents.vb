Namespace My
    ''' <summary>
    ''' The start: MDIParent is the main form; Startup copies the settings into AppVars and reads
    ''' the GLOBNAST cache, VAT rates, home currency, user and company names.
    ''' </summary>
    Partial Friend Class MyApplication

        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.CynoTia.My.Forms.MDIParent
        End Sub

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Global.Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            _NaloziNastavitve()
        End Sub

        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Global.Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            HLovilecNapak._HisLog(e.Exception.ToString, False)
            e.ExitApplication = False
        End Sub

        ''' <summary>Copies the settings into AppVars and reads what the program keeps in memory.</summary>
        Friend Shared Sub _NaloziNastavitve()
            With My.Settings
                AppVars._gsBaza = .Baza
                AppVars._gsDic = .Dic
                AppVars._gsIzpisi = .Izpisi
                AppVars._gsMaster = .Master
                AppVars._gsCilj = .Cilj
                AppVars._gsUporabnik = .Uporabnik
                ' The working year the user chose last (NastNaziva), else the setting's.
                AppVars._gsLetoGK = Knjigovodstvo._NastNaziva("BERI", "LETOGLAVNA", .Uporabnik, .LetoGK)
                AppVars._gsLetoDK = Knjigovodstvo._NastNaziva("BERI", "LETODAVCNA", .Uporabnik, .LetoGK)
                AppVars._gsPotDoIzpisov = .PotDoIzpisov
                AppVars._gsProvider = .Provider
                AppVars._gnVelikostFonta = Val(.VelikostFonta)
                AppVars._gsTipPrevoda = .TipPrevoda
            End With
            IO.Directory.CreateDirectory(AppVars._gsPotDoIzpisov)
            ' The program's short date is dd.MM.yy (_PretvoriVSlovenskiDatum prints the reports' dates
            ' in it, the workbook export reads them so).
            Dim objKultura As Globalization.CultureInfo = CType(Globalization.CultureInfo.CurrentCulture.Clone, Globalization.CultureInfo)
            objKultura.DateTimeFormat.ShortDatePattern = "dd.MM.yy"
            Globalization.CultureInfo.DefaultThreadCurrentCulture = objKultura
            Threading.Thread.CurrentThread.CurrentCulture = objKultura
            ' The GLOBNAST cache is read anew by the first _VARGLOB below.
            AppVars._gobjGlobnNastDT = Nothing
            AppVars._gnDdvV = AppVars._VARGLOB("DDVV", "N")
            AppVars._gnDdvN = AppVars._VARGLOB("DDVN", "N")
            AppVars._gDomValuta = AppVars._VARGLOB("DOMVALUTA", "S")
            Using objHDA As New HDABase("P", 120)
                objHDA._sSQL = "SELECT NAZIV FROM UPORABNIK WHERE UPORABNIK=@UPORABNIK"
                objHDA._OpenConnection()
                objHDA._InitializeCommand()
                objHDA._AddParameter("@UPORABNIK", "VARCHAR", -1, AppVars._gsUporabnik)
                AppVars._gsNazivUporabnik = JeNul(objHDA._cobjComm.ExecuteScalar, "").ToString
                objHDA._sSQL = "SELECT NAZIV FROM PROGINF"
                AppVars._gsOpisNaziva = JeNul(objHDA._Izvedi_Sql, "").ToString
            End Using
        End Sub
    End Class
End Namespace
