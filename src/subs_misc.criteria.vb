' Decides whether two persons, or two families, in the data sets held in gsets.dc are close enough
' to count as the same, using a chain of rejection tests that stops at the first failure.
' calcwimdex turns a name into an eight-character code: a class letter followed by digits.
' meetcriteria and meetlcriteria compare two persons, possibly from two data sets, partly through
' their stored anwimdex and vnwimdex codes. Within one data set, both call thesearenotgenerations,
' which searches descendants recursively through inotfoundasdescendantofj. meetfcriteria compares
' two families of one data set by running meetcriteria on their partners and rangeallowsmarriage,
' which moves a family's start back to its earliest child birth through lateststart.
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Math
Imports gedcompare_7._3.cDeclares
Imports gedcompare_7._3.gedcomset
Partial Module subs_misc
    ''' <summary>
    ''' Builds a name code from a class letter, taken from the first consonant that has a class,
    ''' followed by digits for the letter run, cut or zero-padded to eight characters. Empty input,
    ''' or input without any letter, returns the seven-zero string instead. Example: "Smith" gives
    ''' S→2 (class G), M→5, I→8, T→3, H ignored, so "G2583", padded to "G2583000".
    ''' </summary>
    Public Function calcwimdex(ByVal stringin As String) As String
        '
        ' soundex per naam
        '
        Dim wk As String
        If stringin = "" Then Return "0000000"
        wk = stringin.ToUpper
        ' Leading characters outside A–Z, such as spaces or punctuation, are dropped so the code
        ' starts at the first letter.
        While "A" > Left(wk, 1) Or Left(wk, 1) > "Z"
            wk = Mid(wk, 2)
            If wk = "" Then Return "0000000"
        End While
        Dim ans As String = "", k As Integer, firstletter As String = ""
        For k = 1 To wk.Length ' letters only
            If "A" <= Left(wk, 1) And Left(wk, 1) <= "Z" Then
                ' A digit is added only when it differs from the last one appended, so "SS" or
                ' "MN" give one digit; vowels 7 and 8 also suppress each other, so "AE" gives only
                ' 7. H and W add nothing, so "SHS" still gives one 2, and characters with no Case
                ' add nothing either.
                Select Case Mid(wk, k, 1)
                    Case "A", "O"
                        If Not ans.EndsWith("7") And Not ans.EndsWith("8") Then ans = ans & "7"
                        If k < wk.Length Then  ' K is 1-based
                            If Mid(wk, k + 1, 1) = "J" Then k += 1   ' add 1 to k to trigger an addition onto the loop count in next for loop - In VB you CAN change the loop variable (K) 
                        End If
                    Case "E", "I", "Y"
                        If Not ans.EndsWith("7") And Not ans.EndsWith("8") Then ans = ans & "8"
                        If k < wk.Length Then
                            If Mid(wk, k + 1, 1) = "J" Then k += 1
                        End If
                    Case "H", "W"
                        ' ignore
                    Case "B", "F", "P", "V"
                        If Right(ans, 1) <> "1" Then ans = ans & "1"
                        ' firstletter is set once, by the first consonant with a class, so "Anna"
                        ' gives A→7, N→5 with class M, the second N suppressed, A→7, hence "M757"
                        ' and "M7570000".
                        If firstletter = "" Then
                            firstletter = "B"
                        End If
                    Case "C", "G", "J", "K", "Q", "S", "X", "Z"
                        If firstletter = "" Then
                            firstletter = "G"
                        End If
                        If Right(ans, 1) <> "2" Then ans = ans & "2"
                    Case "D", "T"
                        If firstletter = "" Then
                            firstletter = "T"
                        End If
                        If Right(ans, 1) <> "3" Then ans = ans & "3"
                    Case "L"
                        If firstletter = "" Then
                            firstletter = "L"
                        End If
                        If Right(ans, 1) <> "4" Then ans = ans & "4"
                    Case "M", "N"
                        If firstletter = "" Then
                            firstletter = "M"
                        End If
                        If Right(ans, 1) <> "5" Then ans = ans & "5"
                    Case "R"
                        If firstletter = "" Then
                            firstletter = "R"
                        End If
                        If Right(ans, 1) <> "6" Then ans = ans & "6"
                End Select
            End If
        Next
        If firstletter = "" Then firstletter = "0"
        ans = firstletter & ans
        If ans = "" Then Return "00000000"
        ' Longer codes keep their first eight characters; shorter ones are padded with zeros up to
        ' eight.
        If ans.Length > 8 Then ans = Left(ans, 8)
        If ans.Length < 8 Then ans = ans & Left("0000000", 8 - ans.Length)
        Return ans
    End Function
    ''' <summary>
    ''' Returns True when i and j cannot be ancestor and descendant of each other in data set dsn,
    ''' False when one is found among the other's descendants. Birth dates fewer than 14*365 = 5110
    ''' days apart return True at once. Otherwise the person with the later abirtdate is searched
    ''' for below the other; if either birth is missing, both directions are searched.
    ''' </summary>
    Public Function thesearenotgenerations(ByVal dsn As Integer, ByVal i As Integer, ByVal j As Integer) As Boolean
        Dim verschil As TimeSpan
        Dim iwim, twim, jwim As Integer
        twim = dsn
        With gsets.dc(twim)
            '' first try birth dates
            If Not iswimnull(.pers(j).cabirtdate, False) And Not iswimnull(.pers(i).cabirtdate, False) Then
                If .pers(j).cabirtdate >= .pers(i).cabirtdate Then
                    verschil = .pers(j).cabirtdate.Subtract(.pers(i).cabirtdate)
                    ' less than 14 years apart cannot be parent and child     ' 20 Nov 2017
                    If verschil.Days < (14 * 365) Then Return True

                Else
                    verschil = .pers(i).cabirtdate.Subtract(.pers(j).cabirtdate)
                    ' less than 14 years apart cannot be parent and child     ' 20 Nov 2017
                    If verschil.Days < (14 * 365) Then Return True

                End If
            End If

            ' IIf evaluates both calls; the result is True only when neither person is a
            ' descendant of the other.
            If iswimnull(.pers(i).abirtdate, False) Or iswimnull(.pers(j).abirtdate, False) Then
                Return IIf(inotfoundasdescendantofj(i, j, dsn), inotfoundasdescendantofj(j, i, dsn), False)
            End If
            ' A later birth makes i the younger, so only i is searched for below j.
            If .pers(i).abirtdate > .pers(j).abirtdate Then
                Return inotfoundasdescendantofj(i, j, dsn)
            Else
                Return inotfoundasdescendantofj(j, i, dsn)
            End If
        End With
    End Function
    ''' <summary>
    ''' Depth-first search: for each record of j with tag 144 whose decoded family number is
    ''' positive, reads that family's records with tag 109, decodes each to a person number and
    ''' returns False when it equals i, otherwise recurses into that person. Returns True only after
    ''' every branch ends without meeting i. Example: j → family → child c → family → child i
    ''' returns False at the second level.
    ''' </summary>
    Public Function inotfoundasdescendantofj(ByVal i As Integer, ByVal j As Integer, ByVal dsn As Integer) As Boolean
        ' true als het  geen afstammeling van j is
        Dim iwim, wjwim, wpwim, iindex, pindex, fams, wpersnum As Integer
        wjwim = dsn
        With gsets.dc(wjwim)
            For iwim = 1 To .pers(j).numrecords
                If .pers(j).recs(iwim).tag = 144 AndAlso gsets.dc(dsn).decodefamsnum(.pers(j).recs(iwim).data, False) > 0 Then
                    With gsets.dc(dsn)
                        wpwim = dsn
                        fams = gsets.dc(dsn).decodefamsnum(.pers(j).recs(iwim).data, False)
                        For pindex = 1 To gsets.dc(wpwim).fams(fams).numrecords
                            If gsets.dc(wpwim).fams(fams).recs(pindex).tag = 109 Then
                                wpersnum = gsets.dc(dsn).decodepersnum(gsets.dc(wpwim).fams(fams).recs(pindex).data, False)
                                If wpersnum = i Then Return False
                                ' Non-positive decoded person numbers are not followed.
                                If wpersnum > 0 Then
                                    If Not inotfoundasdescendantofj(i, wpersnum, dsn) Then Return False
                                End If
                            End If
                        Next
                    End With
                End If
            Next
        End With
        Return True
    End Function
    ''' <summary>
    ''' Stricter person test: given-name and surname codes must be exactly equal, and i's codes must
    ''' not be the seven-zero value, whereas meetcriteria compares codes only when both are
    ''' non-zero. It runs no age, death-date, birthplace or parent checks, and brosys runs whatever
    ''' light is. Identical or non-positive indexes return True without further tests.
    ''' </summary>
    Public Function meetlcriteria(ByVal dsn As Integer, ByVal i As Integer, ByVal j As Integer, ByVal dsn2 As Integer, Optional ByVal light As Boolean = False) As Boolean
        Dim vader, moeder, gvader, gmoeder, fam, k, kwim As Integer
        Dim neklar, kindruimte As Boolean
        If i = j Then ' zelfde dsn en persoonsnummer, dus per ongeluk tegengekomen
            Return True
        End If
        If i <= 0 Or j <= 0 Then Return True '' 2 Feb 2008  one is not found

        If dsn2 = 0 Then dsn2 = dsn '' somtimes we just provide dsn, not all dsns in all comparisons.
        If daterangesnotconflict(dsn, i, j, dsn2, "") < 0 Then Return False
        If brosys(dsn, i, j, dsn2) Then Return False
        If verbodennamen.contains(gsets.dc(dsn).pers(i).name) Then Return False
        If verbodennamen.contains(gsets.dc(dsn2).pers(j).name) Then Return False
        If verbodenvoornamen.contains(gsets.dc(dsn).pers(i).firstname) Then Return False
        If verbodenvoornamen.contains(gsets.dc(dsn2).pers(j).firstname) Then Return False

        neklar = gsets.dc(dsn).pers(i).recs Is Nothing Or gsets.dc(dsn2).pers(j).recs Is Nothing

        If neklar Then Return False
        ' The other's id is normalised by trimming trailing *, @ and ? and appending one @ before
        ' the lookup, e.g. "@I12@*" becomes "@I12@"; here the notsameas lists are checked only
        ' when both persons come from the same data set.
        neklar = dsn = dsn2 AndAlso gsets.dc(dsn).pers(i).notsameas.contains(gsets.dc(dsn).pers(j).id.TrimEnd("*", "@", "?") & "@")
        If neklar Then Return False
        neklar = dsn = dsn2 AndAlso gsets.dc(dsn).pers(j).notsameas.contains(gsets.dc(dsn).pers(i).id.TrimEnd("*", "@", "?") & "@")
        If neklar Then Return False
        If gsets.dc(dsn).pers(i).sex <> gsets.dc(dsn2).pers(j).sex Then Return False '' Feb 2007
        If gsets.dc(dsn).pers(i).vnwimdex <> gsets.dc(dsn2).pers(j).vnwimdex _
        Or gsets.dc(dsn).pers(i).anwimdex = "0000000" Or gsets.dc(dsn).pers(i).vnwimdex = "0000000" _
         Or gsets.dc(dsn).pers(i).anwimdex <> gsets.dc(dsn2).pers(j).anwimdex _
         Then
            Return False
        End If
        kwim = 0 ' was 1 feb 2007
        ' Within one data set, a candidate that is an ancestor or descendant of the other person
        ' is rejected.
        If dsn = dsn2 AndAlso Not thesearenotgenerations(dsn, i, j) Then Return False '' Feb 2007
        Return True
        '
    End Function
    ''' <summary>
    ''' Looser person test, also used by meetfcriteria: compares person i of data set dsn with
    ''' person j of dsn2 and returns False at the first failed test. Name codes are compared only
    ''' when both are non-zero, parents only when both sides know them, and light skips only the
    ''' brosys test.
    ''' </summary>
    Public Function meetcriteria(ByVal dsn As Integer, ByVal i As Integer, ByVal j As Integer, ByVal dsn2 As Integer, Optional ByVal light As Boolean = False) As Boolean
        Dim vader, moeder, gvader, gmoeder, fam, k, kwim As Integer
        Dim neklar, kindruimte As Boolean
        ' A calcminage of -1 triggers calculateages for the whole data set before ages are
        ' compared.
        If gsets.dc(dsn).pers(i).calcminage = -1 Then fread.calculateages(dsn)
        If gsets.dc(dsn2).pers(j).calcminage = -1 Then fread.calculateages(dsn2)

        ' Absolute age difference: ages 30 and 85 give -55, then -55 - 2*(-55) = 55, which is over
        ' 50 and rejects.
        Dim verschil = gsets.dc(dsn).pers(i).calcminage - gsets.dc(dsn2).pers(j).calcminage
        If verschil < 0 Then verschil = verschil - 2 * verschil
        If verschil > 50 Then Return False

        If i = j Then ' zelfde dsn en persoonsnummer, dus per ongeluk tegengekomen
            Return True
        End If
        If i <= 0 Or j <= 0 Then Return True '' 2 Feb 2008  one is not found


        If Not light AndAlso brosys(dsn, i, j, dsn2) Then Return False

        If gsets.dc(dsn).pers(i).name = "//" Or gsets.dc(dsn).pers(i).name = "" Then Return False
        If gsets.dc(dsn2).pers(j).name = "//" Or gsets.dc(dsn2).pers(j).name = "" Then Return False
        ' A death before the other person's birth rejects; the cadeatdate and cabirtdate fields
        ' are compared only when the text fields adeatdate and abirtdate are set.
        If gsets.dc(dsn).pers(i).adeatdate <> "" And gsets.dc(dsn2).pers(j).abirtdate <> "" Then
            If gsets.dc(dsn).pers(i).cadeatdate < gsets.dc(dsn2).pers(j).cabirtdate Then Return False
        End If

        If gsets.dc(dsn2).pers(j).adeatdate <> "" And gsets.dc(dsn).pers(i).abirtdate <> "" Then
            If gsets.dc(dsn2).pers(j).cadeatdate < gsets.dc(dsn).pers(i).cabirtdate Then Return False
        End If
        If verbodennamen.contains(gsets.dc(dsn).pers(i).name) Then Return False
        If verbodennamen.contains(gsets.dc(dsn2).pers(j).name) Then Return False
        If verbodenvoornamen.contains(gsets.dc(dsn).pers(i).firstname) Then Return False
        If verbodenvoornamen.contains(gsets.dc(dsn2).pers(j).firstname) Then Return False

        If daterangesnotconflict(dsn, i, j, dsn2, "") < 0 Then Return False
        neklar = gsets.dc(dsn).pers(i).recs Is Nothing Or gsets.dc(dsn2).pers(j).recs Is Nothing

        If neklar Then Return False
        neklar = gsets.dc(dsn).pers(i).notsameas.contains(gsets.dc(dsn2).pers(j).id.TrimEnd("*", "@", "?") & "@")
        If neklar Then Return False
        neklar = gsets.dc(dsn2).pers(j).notsameas.contains(gsets.dc(dsn).pers(i).id.TrimEnd("*", "@", "?") & "@")
        If neklar Then Return False
        If gsets.dc(dsn).pers(i).sex <> gsets.dc(dsn2).pers(j).sex Then Return False '' Feb 2007
        ' Birthplaces matter only when procopt_automatic_merge is 3 or more and both places are
        ' given; their wabirtplac values must then match.
        If procopt_automatic_merge >= 3 AndAlso gsets.dc(dsn).pers(i).abirtplac <> "" And gsets.dc(dsn2).pers(j).abirtplac <> "" And gsets.dc(dsn).pers(i).wabirtplac <> gsets.dc(dsn2).pers(j).wabirtplac Then Return False
        ' A seven-zero code counts as unknown here and never rejects, unlike in meetlcriteria.
        If gsets.dc(dsn).pers(i).anwimdex <> "0000000" And gsets.dc(dsn2).pers(j).anwimdex <> "0000000" And gsets.dc(dsn).pers(i).anwimdex <> gsets.dc(dsn2).pers(j).anwimdex Then Return False
        If gsets.dc(dsn).pers(i).vnwimdex <> "0000000" And gsets.dc(dsn2).pers(j).vnwimdex <> "0000000" And gsets.dc(dsn).pers(i).vnwimdex <> gsets.dc(dsn2).pers(j).vnwimdex Then Return False
        If dsn = dsn2 AndAlso Not thesearenotgenerations(dsn, i, j) Then Return False '' Feb 2007
        ' now the parents, the order of swap could create problems

        ' --------------------------- we cannot use iwim for cross descents, but must rely on soundex ---------------

        '' iwim has changed considerably - person has variable number of parents
        '' so therefore we will now put in a check on family names of the parents (soundex)
        '' and decide to halt there is no commonality between names of both kinds of parents
        '             family id is only provided for the major name
        '             and there are situations where there is inconsistency in ways in which maiden and married names are allocated
        vader = gsets.dc(dsn).decodepersnum(gsets.dc(dsn).pers(i).fatherid, False)
        ' vader and gmoeder are i's father and mother in dsn; gvader and moeder are j's father and
        ' mother in dsn2.
        moeder = gsets.dc(dsn2).decodepersnum(gsets.dc(dsn2).pers(j).motherid, False)
        gvader = gsets.dc(dsn2).decodepersnum(gsets.dc(dsn2).pers(j).fatherid, False)
        gmoeder = gsets.dc(dsn).decodepersnum(gsets.dc(dsn).pers(i).motherid, False)
        ' Fathers must agree in both name codes and have date ranges that do not conflict
        ' (daterangesnotconflict not negative); an unknown parent on either side skips the test.
        ' Mothers follow the same rule below.
        If vader > 0 And gvader > 0 Then
            If Not (gsets.dc(dsn).pers(vader).vnwimdex = gsets.dc(dsn2).pers(gvader).vnwimdex And gsets.dc(dsn).pers(vader).anwimdex = gsets.dc(dsn2).pers(gvader).anwimdex And daterangesnotconflict(dsn, vader, gvader, dsn2, "") >= 0) Then
                Return False
            End If
        End If

        If gmoeder > 0 And moeder > 0 Then
            If Not (gsets.dc(dsn).pers(gmoeder).vnwimdex = gsets.dc(dsn2).pers(moeder).vnwimdex And gsets.dc(dsn).pers(gmoeder).anwimdex = gsets.dc(dsn2).pers(moeder).anwimdex And daterangesnotconflict(dsn, gmoeder, moeder, dsn2, "") >= 0) Then
                Return False
            End If
        End If
        Return True

    End Function

    ''' <summary>
    ''' Compares families i and j of one data set dsn. It rejects on missing records, ids ending in
    ''' #, start dates more than 15*365 = 5475 days apart, notsameas entries, a family with no
    ''' decodable partner, partners failing meetcriteria, a partner whose dates do not fit the other
    ''' family, and start-date ranges that do not overlap.
    ''' </summary>
    Public Function meetfcriteria(ByVal dsn As Integer, ByVal i As Integer, ByVal j As Integer, Optional ByVal light As Boolean = False) As Boolean
        Dim vadi, madi, vadj, madj, kwim, si, sj As Integer
        Dim datumi, datumj As Date
        With gsets.dc(dsn)
            If i <= 0 And j > 0 Then Return False '20 feb 2009
            If .fams(i).recs Is Nothing Or .fams(j).recs Is Nothing Then Return False
            If Right(.fams(i).id, 1) = "#" Or Right(.fams(j).id, 1) = "#" Then Return False 'these are incomplete families, partners of multiple wives

            ' Distinct negative values mark partners not yet decoded; afterwards only the sign is
            ' tested, so a family with neither husbid nor wifeid is rejected by the < 0 checks.
            vadi = -1
            madj = -1
            vadj = -2
            madi = -2
            '' check robustly if the marriage dates conflict
            If .fams(i).startdate <> "" And .fams(j).startdate <> "" Then
                datumi = calcdate(.fams(i).startdate)
                datumj = calcdate(.fams(j).startdate)
                If datumj < datumi Then
                    If datumi.Subtract(datumj).Days > (15 * 365) Then Return False
                Else
                    If datumj.Subtract(datumi).Days > (15 * 365) Then Return False
                End If
            End If

            si = i
            ' Family notsameas is matched against the raw id, without the trimming used for
            ' persons.
            If .fams(si).notsameas.contains(.fams(j).id) Then Return False

            Dim dubbel As String = .fams(si).husbid
            If dubbel <> "" Then vadi = gsets.dc(dsn).decodepersnum(dubbel, False)
            dubbel = .fams(si).wifeid

            If dubbel <> "" Then madi = gsets.dc(dsn).decodepersnum(dubbel, False)

            If vadi < 0 And madi < 0 Then Return False
            sj = j
            If .fams(sj).notsameas.contains(.fams(i).id) Then Return False

            dubbel = .fams(sj).husbid
            If dubbel <> "" Then vadj = gsets.dc(dsn).decodepersnum(dubbel, False)
            dubbel = .fams(sj).wifeid
            If dubbel <> "" Then madj = gsets.dc(dsn).decodepersnum(dubbel, False)
            If vadj < 0 And madj < 0 Then Return False
            ' Partners in the same role are compared with the full, non-light person test.
            If madi > 0 And madj > 0 Then
                If Not meetcriteria(dsn, madi, madj, dsn, False) Then Return False
            End If

            If vadi > 0 And vadj > 0 Then 'These persons could in some cases be different due to deaths/divorces and remariages - 
                ''BUT then I think noone will request a merge!
                If Not meetcriteria(dsn, vadi, vadj, dsn, False) Then Return False

            End If

            ' Cross check: each partner with a birtdate is tested against the other family, not
            ' against their own.
            If madj > 0 AndAlso gsets.dc(dsn).pers(madj).birtdate <> "" Then
                If Not rangeallowsmarriage(dsn, gsets.dc(dsn).pers(madj), .fams(i)) Then Return False
            End If

            If madi > 0 AndAlso gsets.dc(dsn).pers(madi).birtdate <> "" Then
                If Not rangeallowsmarriage(dsn, gsets.dc(dsn).pers(madi), .fams(j)) Then Return False
            End If
            If vadj > 0 AndAlso gsets.dc(dsn).pers(vadj).birtdate <> "" Then
                If Not rangeallowsmarriage(dsn, gsets.dc(dsn).pers(vadj), .fams(i)) Then Return False
            End If

            If vadi > 0 AndAlso gsets.dc(dsn).pers(vadi).birtdate <> "" Then
                If Not rangeallowsmarriage(dsn, gsets.dc(dsn).pers(vadi), .fams(j)) Then Return False
            End If

            ' Last, the start-date ranges must overlap, a finer test than the 15-year limit above;
            ' only the Boolean result of rangesoverlap is used.
            If .fams(i).startdate <> "" And .fams(j).startdate <> "" Then
                Dim fuzz As String = ""
                If rangesoverlap(.fams(i).startdate, .fams(j).startdate, fuzz) = False Then Return False
            End If

            Return True
        End With


    End Function
    ''' <summary>
    ''' Returns False when the effective start of relatie is more than 55 calendar years (sex "F")
    ''' or 65 ("M") after persoon.earliestmardate; any other sex, a missing start date or an earlier
    ''' effective start passes. Example: earliestmardate in 1900 and effective start in 1960 give
    ''' 60, which rejects a woman but passes a man.
    ''' </summary>
    Public Function rangeallowsmarriage(ByVal dsn As Integer, ByVal persoon As gedcomset.persrecords, ByVal relatie As gedcomset.famrecords) As Boolean
        ' check if marriage will be grossly outside parents lifespan
        Dim wstartdatum = relatie.startdate
        If wstartdatum = "" Then Return True
        Dim i As Integer
        Dim s As String
        Dim chilp As persrecords
        With gsets.dc(dsn)
            ' The effective start becomes the earliest of the family start date and each child
            ' birth, because lateststart returns the earlier of its two dates.
            For i = 1 To relatie.chilcnt ' check if all children are after effective start ofotherwise can lead to endless loop
                Try
                    chilp = .pers(.decodepersnum(relatie.chilid(i), False))

                    If chilp.abirtdate <> "" Then lateststart(chilp.abirtdate, wstartdatum, s) : wstartdatum = s
                Catch
                    removeline(relatie.chilid, i, -1, 1)
                    i = i - 1
                    wstartdatum = "" '' this is a bit on the dicey side - remove it if there appear problems.
                End Try
            Next

            '
            '     test on limit age of parent
            ' can be no more than 55 for a woman marrying, 65 for a man   extended 15 dec 2019
            Dim eerstevervroegdekind As Date = calcdate(wstartdatum)
            Dim eerstechilddat As Date = persoon.earliestmardate

            If eerstevervroegdekind > eerstechilddat Then
                If persoon.sex = "F" Then
                    If eerstevervroegdekind.Year - eerstechilddat.Year > 55 Then Return False
                End If
                If persoon.sex = "M" Then
                    If eerstevervroegdekind.Year - eerstechilddat.Year > 65 Then Return False
                End If
            End If
            Return True
        End With
    End Function
    ''' <summary>
    ''' Writes into ans, through formatdate, the earlier of a child birth text and a relationship
    ''' start text. Each text containing "AND" is first cut at that word, so a range yields one
    ''' date, and then both texts are parsed with calcdate.
    ''' </summary>
    Public Sub lateststart(ByVal chilbtext As String, ByVal relstarttext As String, ByRef ans As String)
        Dim chilb As String
        If InStr(chilbtext, "AND") <> 0 Then '? drop 'from when multiple children at different times
            chilb = Left(chilbtext, InStr(chilbtext, "AND")).Trim
        Else
            If InStr(chilbtext, "AND") <> 0 Then
                chilb = Left(chilbtext, InStr(chilbtext, "AND")).Trim
            Else
                chilb = chilbtext
            End If
        End If
        Dim reltext As String
        If InStr(relstarttext, "AND") <> 0 Then '? drop 'from when multiple children at different times
            reltext = Left(relstarttext, InStr(relstarttext, "AND")).Trim
        Else
            If InStr(relstarttext, "AND") <> 0 Then
                reltext = Left(relstarttext, InStr(relstarttext, "AND")).Trim

            Else
                reltext = relstarttext
            End If

        End If

        Dim chilb1 As Date = calcdate(chilb)
        Dim reltext1 As Date = calcdate(reltext)
        ' Equal dates keep reltext, so the relationship start wins a tie.
        If chilb1 < reltext1 Then reltext = chilb
        ans = formatdate(reltext, False, "")
    End Sub
End Module
