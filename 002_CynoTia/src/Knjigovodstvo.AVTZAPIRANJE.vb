' Runs the dbo.AvtomatskoZapiranje stored procedure from a user-confirmed starting year, proposing
' the newest KNJ year with OBDOBJE=0 and showing a wait window until it finishes.
Partial Module Knjigovodstvo
    Sub _AVTZAPIRANJE()
        Dim oPoc As New Pocakaj
        oPoc.Text = "ZAPIRANJE ODPRTIH POSTAVK..."
        oPoc.Show()

        Dim _TpLeto As String = AppVars._gsLetoGK
        Using _h As New HDABase("P", 120)
            ' Sorting by LETO DESC makes TOP 1 return the newest year; with no rows,
            ' AppVars._gsLetoGK stays the default.
            _h._sSQL = "SELECT TOP 1 * FROM KNJ WHERE OBDOBJE=0 ORDER BY LETO DESC,OBDOBJE DESC"
            _h._FillDataReader()
            If _h._objDataReader.HasRows Then
                _h._objDataReader.Read()
                _TpLeto = _h._objDataReader("LETO").ToString
            End If
        End Using

        Using _h As New HDABase("P", 120)
            _h._sSQL = "dbo.AvtomatskoZapiranje"
            _h._InitializeCommand()
            Dim _sLeto As String = InputBox("za Leto in naprej", , _TpLeto)
            ' InputBox returns an empty string on Cancel, so Cancel and a blank entry both stop
            ' here.
            If _sLeto.Trim = "" Then
                oPoc.Close()
                Exit Sub
            End If
            _h._AddParameter("sLeto", "VARCHAR", 4, _sLeto)
            _h._ExecuteStoredProcedurePARM()
        End Using

        oPoc.Close()
        mDic._MojMsg("ZAPIRANJE JE KONČANO!", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
    End Sub

End Module
