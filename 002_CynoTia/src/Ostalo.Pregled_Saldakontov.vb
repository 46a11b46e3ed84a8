Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Convert
Imports System.Math
Imports CynoTia.jtSQL
Imports System.Drawing.Printing
Imports Microsoft.Office.Interop.Word
Imports CynoTia.strTabele


Partial Module Ostalo

    ''' <summary>
    ''' Returns the SQL text for the stock card of one article. It also has side effects: the
    ''' per-user helper query GLRACPREJ plus the user name is dropped and recreated, and the shared
    ''' connection AppVars._objConnBaza is closed. The caller must run the returned text only after
    ''' this function returns, because it reads that helper query by name.
    ''' </summary>
    Public Function _VrniSQLKartic(ByVal _objFrm As Object, ByVal sWhere As String, Optional ByVal _sSifraBlaga As String = "", Optional ByVal _sImeDica As String = "", Optional ByVal _sStaraBaza As String = "", Optional ByVal _bMaterialne As Boolean = False, Optional ByVal _bVse As Boolean = False) As String
        ' sWhere is inserted verbatim after WHERE when it is non-empty, and it then takes
        ' precedence over both the explicit article code and the form field. The caller must
        ' therefore pass valid SQL for the active provider, with any quotes already doubled.
        Dim sSqlPogoj As String = sWhere
        Dim _bHlp As Boolean
        Dim _sSQLunionOStale As String
        ' _sSQLhelp is built in two steps. The provider-specific column list comes first, and a
        ' FROM, WHERE and GROUP BY tail is appended to it later, so the tail always follows
        ' whichever column list was chosen for SQL Server or Access.
        Dim _sSQLhelp As String
        Dim _sSklepVkljuceni As String = ""
        Dim _sSklepIzklj As String = ""
        Dim _sSqlKartic As String


        If _sStaraBaza <> "" Then
        End If

        ' _sSQLbaza1 is the UNION text saved as the per-user helper query. It maps each document
        ' number to its customer code, customer name, the two discounts and DOKUMENT, and the card
        ' select then joins these on stevilka.
        Dim _sSQLbaza1 As String
        Dim _sSQLbaza2 As String
        If _sSklepVkljuceni <> "" Then
            _sSQLbaza1 = " select stevilka, stranka ,stranke.naziv1, rabat1, nracun.rabat2, DOKUMENT from nracun   left join stranke  on nracun.STRANKA=stranke.sifra IN '" & _sSklepVkljuceni & "'" _
                & " union select stevilka, stranka,stranke.naziv1, 0 ,0, DOKUMENT from prejem  left join stranke  on prejem.STRANKA=stranke.sifra IN '" & _sSklepVkljuceni & "'" _
                & "  UNION select stevilka, stranka ,stranke.naziv1, rabat1, 0, DOKUMENT from prenos  left join stranke on PRENOS.STRANKA=stranke.sifra IN '" & _sSklepVkljuceni & "'" _
                & " UNION select stevilka,stranka ,stranke.naziv1,rabat1, izdajapro.rabat2, DOKUMENT from izdajapro  left join stranke on IZDAJAPRO.STRANKA=stranke.sifra IN '" & _sSklepVkljuceni & "'" _
                & " union select stevilka,stranka,stranke.naziv1,0,0, DOKUMENT from prejempro  left join stranke  on prejempro.STRANKA=stranke.sifra IN '" & _sSklepVkljuceni & "'" _
                & " UNION select stevilka,stranka ,stranke.naziv1,rabat1, izdaja.rabat2, DOKUMENT from izdaja   left join stranke on IZDAJA.STRANKA=stranke.sifra IN '" & _sSklepVkljuceni & "'" _
                & " union select stevilka,stranka,stranke.naziv1,0,0, DOKUMENT from prejemm  left join stranke on prejemm.STRANKA=stranke.sifra IN '" & _sSklepVkljuceni & "'"

            If _sSklepIzklj <> "" Then
                _sSQLbaza2 = " select stevilka,stranka ,stranke.naziv1, rabat1, nracun.rabat2,DOKUMENT from nracun   left join stranke  on nracun.STRANKA=stranke.sifra IN '" & _sSklepIzklj & "'" _
                    & " union select stevilka,stranka,stranke.naziv1, 0 ,0, DOKUMENT from prejem  left join stranke  on prejem.STRANKA=stranke.sifra IN '" & _sSklepIzklj & "'" _
                    & "  UNION select stevilka,stranka ,stranke.naziv1, rabat1, 0, DOKUMENT from prenos  left join stranke on PRENOS.STRANKA=stranke.sifra IN '" & _sSklepIzklj & "'" _
                    & " UNION select stevilka,stranka ,stranke.naziv1,rabat1, izdajapro.rabat2, DOKUMENT from izdajapro  left join stranke on IZDAJAPRO.STRANKA=stranke.sifra IN '" & _sSklepIzklj & "'" _
                    & " union select stevilka,stranka,stranke.naziv1,0,0, DOKUMENT from prejempro  left join stranke  on prejempro.STRANKA=stranke.sifra IN '" & _sSklepIzklj & "'" _
                    & " UNION select stevilka,stranka ,stranke.naziv1,rabat1, izdaja.rabat2, DOKUMENT from izdaja   left join straNKE on IZDAJA.STRANKA=stranke.sifra IN '" & _sSklepIzklj & "'" _
                    & " union select stevilka,stranka,stranke.naziv1,0,0, DOKUMENT from prejemm  left join stranke on prejemm.STRANKA=stranke.sifra IN '" & _sSklepIzklj & "'"
            End If
        Else
            ' With _bMaterialne set, the NERAZRAC global picks the source tables. When the flag is
            ' true, nracun is left out and prejempro is included. When it is false, nracun is
            ' included and prejempro is not. The prejem table is absent from both variants.
            If _bMaterialne = True Then
                If CBool(AppVars._VARGLOB("NERAZRAC", "L", Nothing, False)) = True Then
                    ' Here prenos is the first UNION branch, and a UNION takes its column names
                    ' from its first select. Its literal 0 therefore needs the alias rabat2 so the
                    ' card select can find a column of that name.
                    _sSQLbaza1 = " select stevilka, stranka ,stranke.naziv1, rabat1, 0 as rabat2, DOKUMENT from prenos " _
                        & " left join stranke on PRENOS.STRANKA=stranke.sifra " _
                        & " UNION select stevilka, stranka ,stranke.naziv1,rabat1, izdajapro.rabat2, DOKUMENT from izdajapro " _
                        & " left join stranke on IZDAJAPRO.STRANKA=stranke.sifra " _
                        & " union select stevilka,stranka,stranke.naziv1,0,0, DOKUMENT from prejempro left join stranke on prejempro.STRANKA=stranke.sifra " _
                        & " UNION select stevilka,stranka ,stranke.naziv1,rabat1, izdaja.rabat2, DOKUMENT from izdaja " _
                        & " left join stranke on IZDAJA.STRANKA=stranke.sifra " _
                        & " union select stevilka, stranka,stranke.naziv1,0,0, DOKUMENT from prejemm left join stranke on prejemm.STRANKA=stranke.sifra "
                Else

                    ' With nracun first, its rabat2 column gives the result column its name. The
                    ' later branches only have to match that column in position and type.
                    _sSQLbaza1 = " select stevilka,stranka ,stranke.naziv1, rabat1, nracun.rabat2, DOKUMENT from nracun  " _
                        & " left join stranke on nracun.STRANKA=stranke.sifra " _
                        & " UNION select stevilka, stranka ,stranke.naziv1, rabat1, 0, DOKUMENT from prenos " _
                        & " left join stranke on PRENOS.STRANKA=stranke.sifra " _
                        & " UNION select stevilka,stranka ,stranke.naziv1,rabat1, izdajapro.rabat2, DOKUMENT from izdajapro " _
                        & " left join stranke on IZDAJAPRO.STRANKA=stranke.sifra " _
                        & " UNION select stevilka, stranka ,stranke.naziv1,rabat1, izdaja.rabat2, DOKUMENT from izdaja " _
                        & " left join stranke on IZDAJA.STRANKA=stranke.sifra " _
                        & " union select stevilka, stranka,stranke.naziv1,0,0, DOKUMENT from prejemm left join stranke on prejemm.STRANKA=stranke.sifra "
                End If
            Else

                If _bHlp = True Then
                    _sSQLbaza1 = " select stevilka,stranka ,stranke.naziv1, rabat1, 0 as rabat2, DOKUMENT from prenos " _
                         & " left join stranke on PRENOS.STRANKA=stranke.sifra " _
                         & " UNION select stevilka,stranka ,stranke.naziv1,rabat1, izdajapro.rabat2, DOKUMENT from izdajapro " _
                         & " left join stranke on IZDAJAPRO.STRANKA=stranke.sifra " _
                         & " union select stevilka,stranka,stranke.naziv1,0,0, DOKUMENT from prejempro left join stranke on prejempro.STRANKA=stranke.sifra " _
                         & " UNION select stevilka,stranka ,stranke.naziv1,rabat1, izdaja.rabat2, DOKUMENT from izdaja " _
                         & " left join stranke on IZDAJA.STRANKA=stranke.sifra " _
                         & " union select stevilka,stranka,stranke.naziv1,0,0, DOKUMENT from prejemm left join stranke on prejemm.STRANKA=stranke.sifra " _
                         & " UNION select stevilka, stranka ,stranke.naziv1,rabat1, izdaja.rabat2, DOKUMENT from nracun " _
                         & " left join stranke on IZDAJA.STRANKA=stranke.sifra " _
                         & " union select stevilka, stranka,stranke.naziv1,0,0, DOKUMENT from prejem left join stranke on prejem.STRANKA=stranke.sifra "
                Else
                    ' Receipt tables supply 0 for both discount columns so every UNION branch has
                    ' the same six columns in the same order: stevilka, stranka, naziv1, rabat1,
                    ' rabat2, DOKUMENT. The card select reads these by name, so a new branch must
                    ' keep that shape. UNION also removes identical rows across tables.
                    _sSQLbaza1 = " select stevilka, stranka ,stranke.naziv1, rabat1, nracun.rabat2, DOKUMENT from nracun  " _
                                  & " left join stranke on nracun.STRANKA=stranke.sifra" _
                                  & " union select stevilka, stranka,stranke.naziv1, 0 ,0,  DOKUMENT FROM prejem left join stranke on prejem.STRANKA=stranke.sifra " _
                                  & " UNION select stevilka,stranka ,stranke.naziv1, rabat1, 0, DOKUMENT from prenos " _
                                  & " left join stranke on PRENOS.STRANKA=stranke.sifra " _
                                  & " UNION select stevilka, stranka ,stranke.naziv1,rabat1, izdajapro.rabat2, DOKUMENT from izdajapro " _
                                  & " left join stranke on IZDAJAPRO.STRANKA=stranke.sifra " _
                                  & " union select stevilka, stranka,stranke.naziv1,0,0, DOKUMENT from prejempro left join stranke on prejempro.STRANKA=stranke.sifra " _
                                  & " UNION select stevilka, stranka ,stranke.naziv1,rabat1, izdaja.rabat2, DOKUMENT from izdaja " _
                                  & " left join stranke on IZDAJA.STRANKA=stranke.sifra " _
                                  & " union select stevilka,stranka,stranke.naziv1,0,0, DOKUMENT from prejemm left join stranke on prejemm.STRANKA=stranke.sifra "
                End If
            End If
        End If

        If _sSklepVkljuceni <> "" Then

        Else
            ' The helper query is joined on stevilka alone. A document number present in more than
            ' one source table with different customer or discount values matches each of those
            ' rows, and its movement lines then repeat on the card.
            Using _objConn As New HDABase("P", 120)
                ' The query name includes the user, so concurrent users each rebuild their own
                ' copy and never replace another user's query. It is deleted first so the create
                ' below always holds the current text of _sSQLbaza1.
                If _objConn._JeQuery("GLRACPREJ" & AppVars._gsUporabnik, "P") = True Then
                    _objConn._BrisiQuery("GLRACPREJ" & AppVars._gsUporabnik)
                End If
            End Using


            ' A fresh HDABase is used for the create. _KreirajQuery receives the text directly and
            ' stores it under the same user-specific name that the FROM clauses below join as
            ' glracprej plus the user name.
            Using _objConn As New HDABase("P", 120)
                _objConn._sSQL = _sSQLbaza1
                _objConn._KreirajQuery("GLRACPREJ" & AppVars._gsUporabnik, _sSQLbaza1)
            End Using

            ' The shared connection is closed here and is not reopened in this function. Code that
            ' uses it afterwards must open it again.
            If Not AppVars._objConnBaza Is Nothing Then
                AppVars._objConnBaza.Close()
            End If

            ' SQL Server and Access need different syntax: CASE against IIF, and + against & for
            ' string concatenation. Both branches must yield the same columns in the same order.
            If AppVars._gsProvider = "SQL" Then
                ' right(STEVILKA,8) shows only the last 8 characters of the document number. The
                ' full number is still used for joins and for ordering the balance.
                _sSQLhelp = "SELECT a.DATUM ,right(a.STEVILKA,8) as stevilka1,DOKUMENT,glracprej" & AppVars._gsUporabnik & ".stranka as strankaS, " _
                         & " glracprej" & AppVars._gsUporabnik & ".naziv1 as nazivS, " _
                         & " blago.SIFRABLAGA as sifrablaga1, (CASE WHEN tipakcije<>'P' THEN a.SKLAD1 ELSE '' END) as vsklad1 ," _
                         & "(CASE WHEN tipakcije='P' THEN a.SKLAD1 ELSE '' END ) as izsklad1, " _
                         & " (CASE WHEN tipakcije='D' THEN a.KOLICINA ELSE 0 END) AS prejem,(CASE WHEN tipakcije='P' THEN " _
                         & " a.KOLICINA ELSE 0 END) AS izdaja, blago.NAZIV AS nazivB, " _
                         & " a.NABCENA , a.PRODCENA, grupa, " _
                          & " A.popust AS POPUST, rabat1, rabat2,(SELECT SUM(KOLICINA*(CASE WHEN TIPAKCIJE='D' THEN 1 ELSE -1 END)) " _
                          & " FROM SKUPAJ D WHERE d.SIFRABLAGA=blago.SIFRABLAGA AND (D.DATUM<A.DATUM OR D.DATUM=A.DATUM AND (D.TIPAKCIJE + D.STEVILKA< A.TIPAKCIJE + A.STEVILKA OR D.STEVILKA=A.STEVILKA AND D.ZAP_ST<=A.ZAP_ST))   ) AS SALDO, " _
                          & "  (CASE WHEN tipakcije='P' THEN " _
                          & "(CASE WHEN OZNAKADOK='N' THEN 'RACUN' ELSE 'IZDAJA' END )" _
                          & "ELSE (CASE  WHEN tipakcije='D' THEN 'PREJEM' ELSE 'PREMIK' END) END) AS tipakcije1 "
            Else
                ' SALDO is a running stock balance per article. The correlated subquery adds
                ' KOLICINA for type D and subtracts it for any other type, up to and including the
                ' current row. Rows are ordered by date, then by the type letter joined with the
                ' number, then by ZAP_ST within a number. Example: for an article with no earlier
                ' movements, a D receipt of 10 and a P issue of 3 on one date give SALDO 10 on the
                ' D row and 7 on the P row, because "D..." sorts before "P...".
                _sSQLhelp = "SELECT a.DATUM ,right(a.STEVILKA,8) as stevilka1,DOKUMENT, glracprej" & AppVars._gsUporabnik & ".stranka as strankaS,  " _
                                & " glracprej" & AppVars._gsUporabnik & ".naziv1 as nazivS," _
                                & " blago.SIFRABLAGA as sifrablaga1, " _
                                & " iif(tipakcije<>'P',a.SKLAD1,'') as vsklad1 ,iif(tipakcije='P',a.SKLAD1,'') as izsklad1 ,  " _
                                & " iif(tipakcije='D',a.KOLICINA,0) AS prejem,iif(tipakcije='P',a.KOLICINA,0) AS izdaja,blago.NAZIV AS nazivB," _
                                & "a.NABCENA , a.PRODCENA, grupa,  " _
                                & " A.popust AS POPUST, rabat1, rabat2," _
                                & " (SELECT SUM(KOLICINA*IIF(TIPAKCIJE='D',1,-1)) FROM SKUPAJ D WHERE d.SIFRABLAGA=blago.SIFRABLAGA AND (D.DATUM<A.DATUM OR D.DATUM=A.DATUM AND (D.TIPAKCIJE & D.STEVILKA< A.TIPAKCIJE & A.STEVILKA OR D.STEVILKA=A.STEVILKA AND D.ZAP_ST<=A.ZAP_ST))   ) AS SALDO, " _
                                & "  iif(tipakcije='P',iif(mid(a.stevilka,5,1)='N','RACUN','IZDAJA'),iif(tipakcije='D','PREJEM','PREMIK')) AS tipakcije1 "
            End If
        End If


        If _sSklepVkljuceni <> "" Then

            If sSqlPogoj <> "" Then
                _sSQLhelp = _sSQLhelp & "  FROM blago" _
                                 & " RIGHT JOIN (skupaj a " _
                         & " INNER JOIN glracprej" & AppVars._gsUporabnik & " ON a.stevilka=glracprej" & AppVars._gsUporabnik & ".stevilka) ON blago.sifrablaga=a.sifrablaga IN '" & _sSklepVkljuceni & "'" & " WHERE " & sSqlPogoj _
                         & " GROUP BY blago.SIFRABLAGA,a.DATUM,a.tipakcije, " _
                         & " a.STEVILKA,a.zap_st,a.SKLAD1,a.NABCENA, a.PRODCENA, a.VREDNOST,glracprej" & AppVars._gsUporabnik & ".naziv1,blago.NAZIV,glracprej" & AppVars._gsUporabnik & ".stranka , a.kolicina, a.popust, rabat1, rabat2, " _
                         & "sifragrupe, DOKUMENT"
            ElseIf _sSifraBlaga <> "" Then


                _sSQLhelp = _sSQLhelp & "  FROM blago" _
                        & " RIGHT JOIN (skupaj a" _
                        & " INNER JOIN glracprej" & AppVars._gsUporabnik & " ON a.stevilka=glracprej" & AppVars._gsUporabnik & ".stevilka) ON blago.sifrablaga=a.sifrablaga IN '" & _sSklepVkljuceni & "'" _
                        & " WHERE A.SIFRABLAGA='" & Replace(_sSifraBlaga, "'", "''") & "'" _
                        & "  GROUP BY blago.SIFRABLAGA,a.DATUM,A.TIPAKCIJE, a.STEVILKA,a.zap_st,a.SKLAD1,a.NABCENA, " _
                        & "a.PRODCENA, a.VREDNOST,glracprej" & AppVars._gsUporabnik & ".naziv1,blago.NAZIV,glracprej" & AppVars._gsUporabnik & ".stranka, a.kolicina, A.popust, rabat1, rabat2, sifragrupe, DOKUMENT "

            Else

                _sSQLhelp = _sSQLhelp & "  FROM blago " _
                        & " RIGHT JOIN (skupaj a" _
                        & " INNER JOIN glracprej" & AppVars._gsUporabnik & " ON a.stevilka=glracprej" & AppVars._gsUporabnik & ".stevilka) ON blago.sifrablaga=a.sifrablaga IN '" & _sSklepVkljuceni & "'" _
                        & " WHERE A.SIFRABLAGA='" & Replace(mDic._VAR("sifrablaga", _objFrm, Nothing) & "", "'", "''") & "'" _
                        & " GROUP BY blago.SIFRABLAGA,a.DATUM,a.tipakcije, " _
                        & " a.STEVILKA,a.zap_st,a.SKLAD1,a.NABCENA, a.PRODCENA, a.VREDNOST,glracprej" & AppVars._gsUporabnik & ".naziv1,blago.NAZIV,glracprej" & AppVars._gsUporabnik & ".stranka , a.kolicina, A.popust, rabat1, rabat2, sifragrupe, DOKUMENT"


            End If

            If _sSklepIzklj <> "" Then
                If sSqlPogoj <> "" Then
                    _sSQLunionOStale = _sSQLunionOStale & "  FROM blago" _
                            & " RIGHT JOIN (skupaj a " _
                        & " INNER JOIN glracprej" & AppVars._gsUporabnik & " ON a.stevilka=glracprej" & AppVars._gsUporabnik & ".stevilka) ON blago.sifrablaga=a.sifrablaga IN '" & _sSklepIzklj & "'" & " WHERE " & sSqlPogoj _
                          & " GROUP BY blago.SIFRABLAGA,a.DATUM,a.tipakcije, " _
                          & " a.STEVILKA,a.zap_st,a.SKLAD1,a.NABCENA, a.PRODCENA, a.VREDNOST,glracprej" & AppVars._gsUporabnik & ".naziv1,blago.NAZIV,glracprej" & AppVars._gsUporabnik & ".stranka , a.kolicina, A.popust, rabat1, rabat2, sifragrupe, DOKUMENT"
                ElseIf _sSifraBlaga <> "" Then

                    _sSQLunionOStale = _sSQLunionOStale & "  FROM blago" _
                            & " RIGHT JOIN (skupaj a" _
                            & " INNER JOIN glracprej" & AppVars._gsUporabnik & " ON a.stevilka=glracprej" & AppVars._gsUporabnik & ".stevilka) ON blago.sifrablaga=a.sifrablaga IN '" & _sSklepIzklj & "'" _
                            & " WHERE A.SIFRABLAGA='" & Replace(_sSifraBlaga, "'", "''") & "'" _
                            & "  GROUP BY blago.SIFRABLAGA,a.DATUM,A.TIPAKCIJE, a.STEVILKA,a.zap_st,a.SKLAD1,a.NABCENA, " _
                            & "a.PRODCENA, a.VREDNOST,glracprej" & AppVars._gsUporabnik & ".naziv1,blago.NAZIV,glracprej" & AppVars._gsUporabnik & ".stranka, a.kolicina, A.popust, rabat1, rabat2, sifragrupe, DOKUMENT "

                Else

                    _sSQLunionOStale = _sSQLunionOStale & "  FROM blago " _
                        & " RIGHT JOIN (skupaj a" _
                        & " INNER JOIN glracprej" & AppVars._gsUporabnik & " ON a.stevilka=glracprej" & AppVars._gsUporabnik & ".stevilka) ON blago.sifrablaga=a.sifrablaga IN '" & _sSklepIzklj & "'" _
                        & " WHERE A.SIFRABLAGA='" & Replace(mDic._VAR("sifrablaga", _objFrm, Nothing) & "", "'", "''") & "'" _
                        & " GROUP BY blago.SIFRABLAGA,a.DATUM,a.tipakcije, " _
                        & " a.STEVILKA,a.zap_st,a.SKLAD1,a.NABCENA, a.PRODCENA, a.VREDNOST,glracprej" & AppVars._gsUporabnik & ".naziv1,blago.NAZIV,glracprej" & AppVars._gsUporabnik & ".stranka , a.kolicina, A.popust, rabat1, rabat2, sifragrupe, DOKUMENT"

                End If
            End If
        Else

            If sSqlPogoj <> "" Then
                ' The select has no aggregate apart from the subquery, so this GROUP BY acts like
                ' DISTINCT over the listed columns. a.tipakcije, a.stevilka and a.zap_st are among
                ' them because the SALDO subquery reads them from the outer row.
                _sSQLhelp = _sSQLhelp & "  FROM blago " _
                        & " RIGHT JOIN (skupaj a" _
                        & " INNER JOIN glracprej" & AppVars._gsUporabnik & " ON a.stevilka=glracprej" & AppVars._gsUporabnik & ".stevilka) ON blago.sifrablaga=a.sifrablaga" & " WHERE " & sSqlPogoj _
                        & " GROUP BY blago.SIFRABLAGA,a.DATUM,a.tipakcije, " _
                        & " a.STEVILKA,a.zap_st,a.SKLAD1,a.NABCENA, a.PRODCENA, a.VREDNOST,glracprej" & AppVars._gsUporabnik & ".naziv1,blago.NAZIV,glracprej" & AppVars._gsUporabnik & ".stranka , a.kolicina, a.popust, rabat1, rabat2, grupA, DOKUMENT"

            ElseIf _sSifraBlaga <> "" Then

                ' An explicit article code uses plain inner joins. A skupaj row with no matching
                ' blago row is dropped here, while the RIGHT JOIN forms below keep it with null
                ' article columns and a null SALDO. oznakadok is grouped because the SQL Server
                ' label expression reads it.
                _sSQLhelp = _sSQLhelp & "  FROM blago " _
                        & " , skupaj a, glracprej" & AppVars._gsUporabnik & " where  a.stevilka=glracprej" & AppVars._gsUporabnik & ".stevilka and  blago.sifrablaga=a.sifrablaga AND " _
                        & " A.SIFRABLAGA='" & Replace(_sSifraBlaga, "'", "''") & "'" _
                        & "  GROUP BY blago.SIFRABLAGA,a.DATUM,A.TIPAKCIJE, a.STEVILKA,a.zap_st,a.SKLAD1,a.NABCENA, " _
                        & "a.PRODCENA, a.VREDNOST,glracprej" & AppVars._gsUporabnik & ".naziv1,blago.NAZIV,glracprej" & AppVars._gsUporabnik & ".stranka, a.kolicina, a.popust, rabat1, rabat2, grupA, DOKUMENT, oznakadok "

            Else

                ' Without an explicit code, the article comes from the form field sifrablaga. & ""
                ' turns a Nothing value into an empty string before the quotes are doubled.
                _sSQLhelp = _sSQLhelp & "  FROM blago " _
                        & " RIGHT JOIN (skupaj a" _
                        & " INNER JOIN glracprej" & AppVars._gsUporabnik & " ON a.stevilka=glracprej" & AppVars._gsUporabnik & ".stevilka) ON blago.sifrablaga=a.sifrablaga" _
                        & " WHERE A.SIFRABLAGA='" & Replace(mDic._VAR("sifrablaga", _objFrm, Nothing) & "", "'", "''") & "'" _
                        & " GROUP BY blago.SIFRABLAGA,a.DATUM,a.tipakcije, " _
                        & " a.STEVILKA,a.zap_st,a.SKLAD1,a.NABCENA, a.PRODCENA, a.VREDNOST,glracprej" & AppVars._gsUporabnik & ".naziv1,blago.NAZIV,glracprej" & AppVars._gsUporabnik & ".stranka , a.kolicina, a.popust, rabat1, rabat2, grupA, DOKUMENT, oznakadok"

            End If

        End If

        ' An unassigned string is Nothing, which VB compares equal to "". In that case only
        ' _sSQLhelp is returned.
        If _sSQLunionOStale <> "" Then
            _sSqlKartic = _sSQLunionOStale _
                           & "  UNION ALL " & _sSQLhelp
        Else
            _sSqlKartic = _sSQLhelp
        End If


        ' The text has no ORDER BY, so the caller decides the row order. SALDO does not depend on
        ' that order.
        Return _sSqlKartic
    End Function


    ''' <summary>
    ''' Shows the balance of customer (K: asset accounts) or supplier (D: liability accounts)
    ''' _sSifraS from the open-item rows (Tip 'S') of the working year in KNJ: per account, or with
    ''' _bOdprte each open item, an account and reference whose balance is not zero.
    ''' </summary>
    Public Sub _Pregled_Saldakontov(ByVal _sTip As String, ByVal _sSifraS As String, Optional ByVal _bOdprte As Boolean = False)
        ' The form is created before Try so the Finally block can release it whether the query,
        ' the binding or the dialog throws.
        Dim _objFrmGrid As New SplosnaGrid
        ' _sOd is the shared FROM/WHERE tail. The chart of accounts is a per-year table whose name
        ' ends with the last two characters of _gsLetoGK, and AktivniPasivni picks the side. The
        ' text ends in GROUP BY k.Konto so the open-items query can append ", k.Sklic" to widen
        ' the grouping, which means any new condition must go before that GROUP BY.
        Dim _sOd As String = " FROM KNJ k JOIN KONTO" & Right(_gsLetoGK, 2) & " kn ON k.Konto=kn.Konto WHERE k.Tip='S' AND k.Leto=@l AND k.Stranka=@s AND kn.AktivniPasivni=@a GROUP BY k.Konto"
        Try
            ' _objTmpDT is replaced with a new empty table before loading, so the grid shows only
            ' this query's rows.
            _objFrmGrid._objTmpDT = New DataTable
            ' The HDABase is disposed at End Using after Load has read every row into the
            ' DataTable, so the grid works from that in-memory copy.
            Using _objHDA As New HDABase("P", 120)
                If _bOdprte Then
                    ' Each row is one open item, an account plus Sklic, with its earliest Dur and
                    ' Valuta. The HAVING rounds the difference to two decimals: Breme 100.00 and
                    ' Dobro 99.999 leave 0.001, which rounds to 0.00, so that item is hidden as
                    ' settled. Items are listed per account, earliest Dur first.
                    _objHDA._sSQL = "SELECT k.Konto, k.Sklic, MIN(k.Dur) AS Dur, MIN(k.Valuta) AS Valuta, SUM(k.Breme) AS Breme, SUM(k.Dobro) AS Dobro, SUM(k.Breme)-SUM(k.Dobro) AS Saldo" & _sOd & ", k.Sklic HAVING ROUND(SUM(k.Breme)-SUM(k.Dobro),2)<>0 ORDER BY k.Konto, MIN(k.Dur)"
                Else
                    ' Per-account totals carry no HAVING, so accounts whose rows net to zero are
                    ' still listed. Saldo is debit minus credit: Breme 500 and Dobro 320 give 180,
                    ' and a negative value means credit exceeds debit.
                    _objHDA._sSQL = "SELECT k.Konto, SUM(k.Breme) AS Breme, SUM(k.Dobro) AS Dobro, SUM(k.Breme)-SUM(k.Dobro) AS Saldo" & _sOd & " ORDER BY k.Konto"
                End If
                _objHDA._InitializeCommand()
                ' The year, code and side are passed as parameters rather than spliced into the
                ' text. A quote in the customer code therefore needs no doubling, unlike the
                ' concatenated queries elsewhere in this module.
                _objHDA._AddParameter("@l", "NVARCHAR", -1, _gsLetoGK)
                _objHDA._AddParameter("@s", "NVARCHAR", -1, _sSifraS)
                ' Only "K" maps to asset accounts (A). "D" and any other value, including an empty
                ' string, map to liability accounts (P).
                _objHDA._AddParameter("@a", "NVARCHAR", -1, IIf(_sTip = "K", "A", "P"))
                _objHDA._FillDataReaderParam()
                ' Load copies every row from the reader into the table and takes the column names
                ' from the select aliases. The format loop below looks up Breme, Dobro and Saldo
                ' by those names, and both queries provide them.
                _objFrmGrid._objTmpDT.Load(_objHDA._objDataReader)
                ' _sLastSql keeps the text with its @l, @s and @a placeholders, not the values
                ' that were bound to them.
                _objFrmGrid._sLastSql = _objHDA._sSQL
            End Using

            _objFrmGrid._objBindingSource.DataSource = _objFrmGrid._objTmpDT
            ' The grid is bound to the binding source's DataSource, which is the DataTable itself,
            ' rather than to the binding source.
            _objFrmGrid._objDataGridView.DataSource = _objFrmGrid._objBindingSource.DataSource
            _objFrmGrid._objDataGridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
            For Each _sStolpec As String In {"Breme", "Dobro", "Saldo"}
                ' "###,##0.00" shows two decimals with group separators taken from the current
                ' culture. So 1234.5 displays as 1,234.50 under an English culture, and a zero
                ' balance as 0.00.
                _objFrmGrid._objDataGridView.Columns(_sStolpec).DefaultCellStyle.Format = "###,##0.00"
            Next
            ' The title prefix goes through _Prevedi, and the customer or supplier code is
            ' appended untranslated. Any _sTip other than "K" gets the supplier title.
            _objFrmGrid.Text = _Prevedi(IIf(_sTip = "K", "Saldakonti kupca ", "Saldakonti dobavitelja ")) & _sSifraS
            _objFrmGrid._objPanelSpodnji.Height = 20
            ' ShowDialog blocks until the user closes the grid, so the Finally block releases the
            ' form only after that.
            _objFrmGrid.ShowDialog()
        Catch ex As Exception
            ' Errors are logged and not rethrown, so the caller cannot tell a failed query from
            ' one that returned no rows.
            _HisLog(ex.Message & "/" & ex.ToString, False)
        Finally
            _objFrmGrid.Dispose()
            _objFrmGrid.Close()
            _objFrmGrid = Nothing
        End Try
    End Sub


End Module
