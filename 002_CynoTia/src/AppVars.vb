Imports System.Data.SqlClient
Imports System.Data.OleDb

''' <summary>
''' Program-wide values: the connection strings of the HDABase letters and the shared connections
''' built from them, the files of the OleDb letters, the user, the working year, VAT rates and other
''' settings that the start fills in, and the GLOBNAST cache behind _VARGLOB.
''' </summary>
Module AppVars

    'Povezovalni nizi: "P" baza, "D" slovar, "I" izpisi, "C" cilj, "M" master
    Public _gsBaza As String = ""
    Public _gsDic As String = ""
    Public _gsIzpisi As String = ""
    Public _gsCilj As String = ""
    Public _gsMaster As String = ""

    'Skupne povezave, eno na črko; HDABase jih ustvari ob prvi rabi
    Public _objConnBazaSQL As SqlConnection
    Public _objConnDicSQL As SqlConnection
    Public _objConnIzpisiSQL As SqlConnection
    Public _objConnCiljSQL As SqlConnection
    Public _objConnOblakSQL As SqlConnection
    Public _objConnNadgradiSQL As SqlConnection
    Public _objConnBaza As OleDbConnection
    Public _objConnDic As OleDbConnection
    Public _objConnIzpisi As OleDbConnection

    'Datoteke za "A" (Access), "B" (dBase) in "E" (Excel) ter mapa za izpise
    Public _gsACC As String = ""
    Public _gsDBF As String = ""
    Public _gsXLS As String = ""
    Public _gsPotDoIzpisov As String = ""

    Public _gsProvider As String = "SQL"
    Public _gsUporabnik As String = ""
    Public _gsNazivUporabnik As String = ""
    Public _gsUporSkup As String = ""
    Public _gsOpisNaziva As String = ""
    Public _gsTipPrevoda As String = ""
    Public _gsImePisave As String = ""
    Public _gsLetoGK As String = ""
    Public _gsLetoDK As String = ""
    Public _gDomValuta As String = ""
    Public _gnDdvV As Double
    Public _gnDdvN As Double
    ' Factor for the sizes kept in the dictionaries: 1 keeps them as stored.
    Public _gnVelikostFonta As Double = 1
    Public _gbNePrikaziListBoxHiText As Boolean

    'Predpomnilnik tabele GLOBNAST
    Public _gobjGlobnNastDT As DataTable

    ''' <summary>The main window; the same object as My.Forms.MDIParent.</summary>
    Public ReadOnly Property _MDIParent As MDIParent
        Get
            Return My.Forms.MDIParent
        End Get
    End Property

    ''' <summary>
    ''' Global setting from table GLOBNAST (type "N", "S", "L" or "D"): reads it, creates it when
    ''' missing, and writes vVrednost into it unless _default is set. Knjigovodstvo._VARGLOB_VRSTA
    ''' does the work; the cache is loaded on first use.
    ''' </summary>
    Public Function _VARGLOB(ByVal _sIme As String, ByVal sTipSpr As String, _
                    Optional ByVal vVrednost As String = Nothing, Optional ByVal _default As Boolean = False) As Object
        If _gobjGlobnNastDT Is Nothing Then
            _gobjGlobnNastDT = New DataTable
            mDic._MyFillDataTable(_gobjGlobnNastDT, "P", "select * from globnast ", 120)
        End If
        Dim s As String = Knjigovodstvo._VARGLOB_VRSTA(_sIme, sTipSpr, vVrednost, _default)
        ' An "L" setting is a Boolean, as its callers use it in Not/Or/If.
        If sTipSpr = "L" AndAlso s <> "" Then Return CBool(s)
        Return s
    End Function

End Module
