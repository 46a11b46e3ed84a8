Imports CynoTia

''' <summary>The input field HiText and the dialogs built from dictionary tables.</summary>
<Collection("Baza")>
Public Class DicFormTests
    <Fact>
    Public Sub HiText_GivesBackTextNumberAndDateInTheFieldsOwnForm()
        Baza._Zacni()
        Dim frm As New Form
        ' The fields of table BLAGO are built as HiText controls on a bare form, so _VAR can
        ' address them by field name.
        mDic._Nalozi_HiText("F4_Polje", "BLAGO", frm, False)
        mDic._VAR("NAZIV", frm, "Vijak M6")
        Assert.Equal("Vijak M6", mDic._VAR("NAZIV", frm))
        mDic._VrniHitext("CENIK1", frm)._Vsebina = 1234.5D
        ' A decimal written into _Vsebina reads back as text with a dot for thousands, a comma for
        ' decimals and two decimals.
        Assert.Equal("1.234,50", mDic._VAR("CENIK1", frm))

        Dim frmPogoji As New Form
        mDic._Nalozi_HiText("P_HiText", "P_PRODAJEGRAF", frmPogoji, False)
        ' A field's key can be its whole SQL condition, with <<vrednost>> where the value goes.
        mDic._VrniHitext("s.DATUM>=<<vrednost>>", frmPogoji)._Vsebina = New Date(2024, 3, 5)
        ' A date reads back as day.month.year.
        Assert.Equal("05.03.2024", mDic._VAR("s.DATUM>=<<vrednost>>", frmPogoji))
    End Sub

    <Fact>
    Public Sub HiText_LooksUpTheDescriptionOfATypedCode()
        Baza._Zacni()
        Dim frm As New Form
        mDic._Nalozi_HiText("F4_Polje", "BLAGO", frm, False)
        Dim objGrupa As HiText = mDic._VrniHitext("GRUPA", frm)
        objGrupa._Vsebina = "ORO"
        ' _NapolniOpis gives True when the typed code is found and fills _OpisSifre with its
        ' description.
        Assert.True(objGrupa._NapolniOpis())
        Assert.NotEqual("", objGrupa._OpisSifre)
        objGrupa._Vsebina = "NI_TAKE"
        Assert.False(objGrupa._NapolniOpis())
        ' A typed numeric code is padded as the list holds it: customer "       2".
        Dim objDobavitelj As HiText = mDic._VrniHitext("DOBAVITELJ", frm)
        objDobavitelj._Vsebina = "2"
        Assert.True(objDobavitelj._NapolniOpis())
        Assert.Equal("       2", objDobavitelj._Vsebina)
    End Sub

    <Fact>
    Public Sub ConditionsForm_GivesBackNaprejAndItsFieldValues()
        Baza._Zacni()
        Dim frm As New PreglediPogoji
        frm._sTabelaDic = "P_SIFRBLAG"
        ' _Azuriraj builds the condition fields from P_SIFRBLAG, so a value can be typed in before
        ' the form is shown.
        frm._Azuriraj()
        mDic._VAR("b.NAZIV LIKE '%<<vrednost>>%'", frm, "Vijak")
        ' The answer is queued before ShowDialog, because ShowDialog blocks until the dialog is
        ' closed.
        _PritisniVDialogu("Button")
        frm.ShowDialog()
        Assert.Equal("Naprej", frm.Tag)
        Assert.Equal("Vijak", mDic._VAR("b.NAZIV LIKE '%<<vrednost>>%'", frm))
    End Sub

    <Fact>
    Public Sub MojMsg_GivesBackThePressedButton()
        ' The press of _NoButton is queued before the message box opens; _MojMsg then gives back
        ' No.
        _PritisniVDialogu("_NoButton")
        Assert.Equal(DialogResult.No, mDic._MojMsg("Ali res?", "Vprašanje", MessageBoxButtons.YesNo))
    End Sub
End Class
