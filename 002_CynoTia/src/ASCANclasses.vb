' Linear searches over ArrayLists whose items have a _sSifra field, IComparer classes for sorting
' row-like items by fields such as Datum and Stevilka, and element classes that carry _sSifra so
' the searches can find them. Items are read late-bound, so any object with the named members
' works, and one without them fails at run time. A search returns a zero-based index into the
' whole list, or -1 when nothing matches. Passing that index plus one as _nStart continues the
' search after a match.
Imports System.Data.SqlClient

Module ASCANclasses

    'STARTPOZICIJA oziroma loop starta od elementa dalje

    Public Function _ASCAN(ByRef _aArray As ArrayList, ByVal cKaj As String, Optional ByVal _nStart As Integer = 0) As Integer

        ' nCount counts every element visited, including skipped ones, so the result is an
        ' absolute index. Example: codes "A","b","a", cKaj "A", _nStart 1: index 0 is skipped and
        ' 2 is returned.
        Dim nCount As Integer = 0
        Dim bNasel As Boolean = False

        'vrnemo -1 če ne najde
        If _aArray Is Nothing Then
            Return -1 ' ne najde - ampak
        Else
            ' Both branches compare codes ignoring case. The first ignores elements before
            ' _nStart. A negative _nStart behaves like 0.
            If _nStart > 0 Then
                For Each aElement As Object In _aArray
                    If nCount >= _nStart Then
                        If aElement._sSifra.ToString.ToUpper = cKaj.ToUpper Then
                            bNasel = True
                            Exit For
                        End If
                    End If
                    nCount += 1
                Next
            Else
                For Each aElement As Object In _aArray
                    If aElement._sSifra.ToString.ToUpper = cKaj.ToUpper Then
                        bNasel = True
                        Exit For
                    End If
                    nCount += 1
                Next
            End If

            ' With no match the loop ends with nCount equal to the list length, so bNasel, not
            ' nCount, tells found from not found.
            If bNasel = True Then
                Return nCount ' najde
            Else
                Return -1 ' ne najde 
            End If
        End If

    End Function

    ''' <summary>
    ''' Works like _ASCAN, but an element must also have _dZaustavitve equal to _dDatum.
    ''' </summary>
    Public Function _ASCAND(ByRef _aArray As ArrayList, ByVal cKaj As String, ByVal _dDatum As Date, Optional ByVal _nStart As Integer = 0) As Integer

        Dim nCount As Integer = 0
        Dim bNasel As Boolean = False

        For Each aElement As Object In _aArray
            If nCount >= _nStart Then
                ' An element whose _dZaustavitve is Nothing never matches, whatever its code.
                If ((aElement._sSifra.ToString.ToUpper = cKaj.ToUpper) And (IIf(aElement._dzaustavitve Is Nothing, False, aElement._dZaustavitve = _dDatum))) Then
                    bNasel = True
                    Exit For
                End If
            End If
            nCount += 1
        Next

        If bNasel = True Then
            Return nCount ' najde
        Else
            Return -1 ' ne najde 
        End If

    End Function

    ''' <summary>
    ''' A code and value pair that _ASCAN finds through _sSifra.
    ''' </summary>
    Public Class _ASCANELEMENT_STRING

        Public _sSifra As String
        Public _sVrednost As String

        Public Sub New(ByVal _Sifra As String, ByVal _Vrednost As String)
            _sSifra = _Sifra
            _sVrednost = _Vrednost
        End Sub

    End Class

    Public Class _MySortClass_ArrayDatum
        Implements IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' Takes element 0 of each item and compares the values mDic._PretvoriV_SQLDatum
            ' returns for them. Strings are compared ignoring case.
            Return New CaseInsensitiveComparer().Compare(mDic._PretvoriV_SQLDatum(x(0), False), mDic._PretvoriV_SQLDatum(y(0), False))
        End Function 'Compare
    End Class

    Public Class _MySortClass_objDRStevilka
        Implements IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' Items are indexed by column name, so they must have a Stevilka column.
            Return New CaseInsensitiveComparer().Compare(x("Stevilka"), y("Stevilka"))
        End Function 'Compare
    End Class

    Public Class _MySortClass_objDRDatumTipAkcije
        Implements IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' The converted Datum is joined with TipAkcije and compared as one string, so rows
            ' with the same converted date are ordered by TipAkcije.
            Return New CaseInsensitiveComparer().Compare(mDic._PretvoriV_SQLDatum(x("Datum"), False) & x("Tipakcije"), mDic._PretvoriV_SQLDatum(y("Datum"), False) & y("TipAkcije"))
        End Function 'Compare
    End Class

    Public Class _MySortClass_objDRDatum
        Implements IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' Raw Datum values are compared without conversion. Values that are not strings are
            ' compared by their own ordering.
            Return New CaseInsensitiveComparer().Compare(x("Datum"), y("Datum"))
        End Function 'Compare
    End Class

    Public Class _MySortClass_objDRDatumStevilka
        Implements IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' Uses the same joined key as the Datum and TipAkcije comparer, with stevilka in place
            ' of the type.
            Return New CaseInsensitiveComparer().Compare(mDic._PretvoriV_SQLDatum(x("Datum"), False) & x("stevilka"), mDic._PretvoriV_SQLDatum(y("Datum"), False) & y("stevilka"))
        End Function 'Compare
    End Class

    Public Class _MySortClass_objDRSifrablaga
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' Every pair reports as equal, so sorting with it orders by no key.
            Return 0
        End Function 'Compare

    End Class

    ''' <summary>
    ''' Carries _sSifra for lookup by _ASCAN, along with a name and numeric amounts that are set
    ''' once in the constructor.
    ''' </summary>
    Public Class _ASCANELEMENT_Davki

        Public _sSifra As String
        Public _sNaziv As String
        Public _nProcDDV As Double
        Public _nNabVred As Double
        Public _nOsnova As Double
        Public _nDDVVred As Double

        Public Sub New(ByVal _Sifra As String, ByVal _Naziv As String, ByVal _ProcDDV As Double, ByVal _NabVred As Double, ByVal _Osnova As Double, ByVal _DDVVred As Double)
            _sSifra = _Sifra
            _sNaziv = _Naziv
            _nProcDDV = _ProcDDV
            _nNabVred = _NabVred
            _nOsnova = _Osnova
            _nDDVVred = _DDVVred
        End Sub

    End Class

End Module
