''' <summary>
''' Runs the duplicate search chosen by menu1.activeoption. Option 1 checks set 1 alone, option 2
''' compares sets 1 and 2, option 3 compares them flatly, and option 4 merges both files into slot
''' 0, checks it, and moves the result to slot 1. Any exception is logged and stops the program.
''' </summary>
Public Class Duplicatesearch

    Const modnum As Integer = 8

    Public Event finished()


    Sub handlescreen()
        Try

            ' debug is never assigned here, so dodupin1a always receives False.
            Dim debug As Boolean
            Select Case menu1.activeoption
                
                Case 1 'check single gedcomfile for duplicated individuals

                    ' Both the read set and the working set point at slot 1 before dodupin1a runs
                    ' on it.
                    commondsntoread = 1
                    commondsn = 1
                    If menu1.eliminate.Checked Then
                        fread.postread_stub()
                    End If
                    dodupin1a(1, commonequls, commonskips, debug, 0)

                Case 2 'check 2 gedcomfiles for duplicated individuals
                    dodupin2(1, 2, commonequls, commonskips, False, 3)
                    ' Each person's maybesameas in sets 1 and 2 is reset after dodupin2, looping
                    ' 1-based up to numpersons.
                    For z As Integer = 1 To gsets.dc(1).numpersons
                        gsets.dc(1).pers(z).maybesameas.reset()
                    Next
                    For z As Integer = 1 To gsets.dc(2).numpersons
                        gsets.dc(2).pers(z).maybesameas.reset()
                    Next
                    ' Slot 3, the last argument given to dodupin2, is replaced with a new
                    ' gedcomset(3).
                    gsets.dc(3) = New gedcomset(3)

                Case 3 'compare 2 gedcomfiles flatly
                    compare2(1, 2, commonequls, commonskips)

                Case 4 'check 1 gedcomfile standard for duplicates (gc5)
                    Dim dsn As Integer = 0
                    ' Slot 0 is rebuilt with dialect GEDCOMPARE and filled from set 1, then set 2.
                    gsets.dc(dsn) = New gedcomset(dsn)
                    gsets.dc(dsn).dialect = "GEDCOMPARE"
                    logsstatusbarupd(taalfile.getvalue("_copyfile1data", Nothing), "", "")
                    gsets.dc(dsn).adddata(1)

                    logsstatusbarupd(taalfile.getvalue("_copyfile2data", Nothing), "", "")
                    gsets.dc(dsn).adddata(2)
                    commondsntoread = dsn
                    commondsn = dsn
                    logsstatusbarupd(taalfile.getvalue("_checkingrelations", Nothing), "", "")
                    ' Family, person, then reference IDs of the merged set are checked, skipchecks
                    ' is cleared and eliminate is ticked before dodupin1a runs.
                    gsets.dc(0).dubfamsid()
                    logsstatusbarupd(taalfile.getvalue("_checkingpersons", Nothing), "", "")
                    gsets.dc(0).dubpersid()
                    logsstatusbarupd(taalfile.getvalue("_checkingothers", Nothing), "", "")
                    fread.dubrefsid(0)
                    skipchecks = False
                    menu1.eliminate.Checked = True

                    dodupin1a(0, commonequls, commonskips, debug, 0)

                    gsets.dc(dsn).removeblanks()
                    ' The result becomes set 1 with dsn 1; slots 0 and 2 get new sets and
                    ' filename2 is cleared.
                    gsets.dc(1) = gsets.dc(0)
                    gsets.dc(1).dsn = 1
                    gsets.dc(0) = New gedcomset
                    gsets.dc(2) = New gedcomset(2)
                    filename2 = ""

            End Select
        Catch kes As Exception
            ' The Dutch message, the stack trace, the inner exception and the current stack are
            ' logged before stopprog(True).
            logsconsolelog("Een fout weerhoudt het systeem ervan verder te gaan, gebruik de gegevens hieronder om de fout te melden" & vbCrLf & kes.Message & kes.StackTrace, fnumlog, Nothing, True, True)
            logsconsolelog(If(kes.InnerException Is Nothing, "", kes.InnerException.ToString) & vbCrLf & Environment.StackTrace, fnumlog, Nothing, True, True)
            stopprog(True)
        End Try

    End Sub

End Class
