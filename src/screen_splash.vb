' Shows the opening window and, once its start button is pressed, runs the program's main loop.
' Each pass shows a fresh menu screen modally, resets the compare settings to fixed defaults, and
' lets the chosen option drive a set sequence of modal screens (files, person list, privacy
' filter, output). These screens share their data through globals such as gsets, files, perslist
' and the file names. The loop repeats until the menu leaves activeoption negative, and the act
' flag keeps a second click from starting another loop while one is running.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1TrueDBGrid
Imports System.drawing.color
Imports mshtml
Public Class screen_splash
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    ''' <summary>
    ''' Written only by the languageactivated setter; the getter does not read it.
    ''' </summary>
    Private langact As Boolean = False
    Private f4closing As Boolean = True
    ''' <summary>
    ''' Used as the last index, 12, of commonequls and commonskips in the resets below.
    ''' </summary>
    Const modnum As Integer = 12
    ''' <summary>
    ''' True while a dialog started from the main loop is open; Button1_Click exits at once when it
    ''' is set.
    ''' </summary>
    Dim act As Boolean = False
    Property languageactivated() As Boolean
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
            langact = Value
        End Set
    End Property


    ''' <summary>
    ''' Reads the language name from the ini file, falling back to "nederlands" when the entry is
    ''' empty. It then builds the version label from the language file's "_version" text and makes
    ''' Button1 the accept button, so Enter starts the main loop.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Refresh()
        taalnaam = gedini.getvalue("taalnaam", fnameini) : If taalnaam = "" Then taalnaam = "nederlands"

        Label5.Text = taalfile.getvalue("_version", Nothing) & " " & "GEDCOMpare 7.6"

        Button1.Focus()
        Me.AcceptButton = Button1
    End Sub


    ''' <summary>
    ''' Runs until the menu returns a negative activeoption. For example, if the menu leaves it at
    ''' -1, Case Else runs Continue Do, the loop test fails and the handler returns. Any other value
    ''' runs its case, and the loop then shows a new menu.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Refresh()
        ' The wait cursor and refresh happen before this guard, so a repeated click still redraws
        ' but starts nothing.
        If act = True Then Exit Sub
        Dim og As Integer
        Dim i As Integer
        Dim ex As Boolean = True
        ' Forces the first test of the loop to pass; menu1 must already exist here, since it is
        ' only replaced inside the loop.
        menu1.activeoption = 0
        Do While menu1.activeoption >= 0

            Try
                act = True

                menu1 = New screen_menu
                Me.Hide()
                Me.ShowInTaskbar = False
                menu1.ShowInTaskbar = True
                Me.ShowInTaskbar = False
                dodialog(menu1)
                Me.ShowInTaskbar = True
                act = False
                ' Each menu choice starts from the same settings: all twelve commonequls entries
                ' True; commonskips 1 to 5 False and 6 to 13 True.
                commonequls(1) = True : commonequls(2) = True : commonequls(3) = True : commonequls(4) = True
                commonequls(5) = True : commonequls(6) = True : commonequls(7) = True : commonequls(8) = True
                commonequls(9) = True : commonequls(10) = True : commonequls(11) = True : commonequls(modnum) = True
                commonskips(1) = False : commonskips(2) = False : commonskips(3) = False : commonskips(4) = False
                commonskips(5) = False : commonskips(6) = True : commonskips(7) = True : commonskips(8) = True
                commonskips(9) = True : commonskips(10) = True : commonskips(11) = True : commonskips(modnum) = True
                commonskips(13) = True 'voor ANNO

                ' Also reset on every pass, so values a previous option changed do not carry over.
                perc_equalvalue = 75
                maxyearrange = 2
                files.processing = False
                files.file1.Text = filename1 : files.file2.Text = filename2
                files.logfile.Text = filenamelog : files.reportfile.Text = filenamerep
                ' Cases 0 to 4 set maxfiles to 1 or 2 and preload the files screen with the
                ' remembered names before showing it.
                Select Case menu1.activeoption
                    Case 0 'Bestand inlezen + Verwijder problemen/inlezen bestanden
                        menu1.maxfiles = 1
                        files.file1.Text = filename1 : files.logfile.Text = filenamelog : files.reportfile.Text = filenamerep
                        act = True
                        files.ShowInTaskbar = True : Me.ShowInTaskbar = False
                        dodialog(files)
                        Me.ShowInTaskbar = True
                        ' The person list opens only when the first data set holds at least one
                        ' person after reading.
                        If gsets.dc(1).numpersons > 0 Then
                            perslist = New screen_perslist()
                            perslist.ShowInTaskbar = True : Me.ShowInTaskbar = False
                            dodialog(perslist)
                            Me.ShowInTaskbar = True
                            perslist = Nothing
                        End If
                    Case 1 'Bestandsvergelijking
                        menu1.maxfiles = 1
                        files.file1.Text = filename1 : files.logfile.Text = filenamelog : files.reportfile.Text = filenamerep
                        act = True
                        files.ShowInTaskbar = True : Me.ShowInTaskbar = False
                        dodialog(files)
                        Me.ShowInTaskbar = True
                        commondsn = 1
                        If menu1.eliminate.Checked = True Then

                            act = True
                            perslist = New screen_perslist : perslist.dsn = 1
                            perslist.ShowInTaskbar = True
                            Me.ShowInTaskbar = False
                            dodialog(perslist)
                            Me.ShowInTaskbar = True
                            act = False
                            perslist = Nothing
                        End If
                    Case 2 'Single vergelijking
                        menu1.maxfiles = 2
                        files.file1.Text = filename1 : files.file2.Text = filename2
                        files.logfile.Text = filenamelog : files.reportfile.Text = filenamerep
                        act = True
                        files.ShowInTaskbar = True : Me.ShowInTaskbar = False
                        dodialog(files)
                        Me.ShowInTaskbar = True
                        act = False
                    Case 3 'Meer-meer vergelijking
                        menu1.maxfiles = 2
                        files.file1.Text = filename1 : files.file2.Text = filename2
                        files.logfile.Text = filenamelog : files.reportfile.Text = filenamerep
                        act = True
                        files.ShowInTaskbar = True : Me.ShowInTaskbar = False
                        dodialog(files)
                        Me.ShowInTaskbar = True
                        act = False
                    Case 4 'zelfde bestand delen tot 1 bestand
                        menu1.maxfiles = 2
                        files.file1.Text = filename1 : files.file2.Text = filename2
                        files.logfile.Text = filenamelog : files.reportfile.Text = filenamerep
                        act = True
                        Me.Hide()
                        files.ShowInTaskbar = True : Me.ShowInTaskbar = False
                        dodialog(files)
                        Me.ShowInTaskbar = True
                        commondsn = 1 : commondsntoread = 1
                        act = True
                        perslist = New screen_perslist
                        perslist.ShowInTaskbar = True : Me.ShowInTaskbar = False
                        dodialog(perslist)
                        Me.ShowInTaskbar = True
                        act = False
                        perslist = Nothing
                    ' Reads one file and resolves its references with the second file box cleared.
                    ' When the privacy-filter option is ticked, the filter and person list screens
                    ' run before the output screen.
                    Case 5, 6
                        files.file1.Text = filename1 : files.file2.Text = ""
                        files.logfile.Text = filenamelog : files.reportfile.Text = filenamerep
                        act = True
                        files.ShowInTaskbar = True : Me.ShowInTaskbar = False
                        dodialog(files)
                        fread.resolverefsfase1(1, False)
                        Me.ShowInTaskbar = True
                        If menu1.procopt_privfilter.Checked = True Then
                            privacy.ShowInTaskbar = True : Me.ShowInTaskbar = False
                            privacy = New screen_filter : dodialog(privacy)
                            Me.ShowInTaskbar = True
                            perslist = New screen_perslist
                            perslist.ShowInTaskbar = True : Me.ShowInTaskbar = False
                            dodialog(perslist)
                            Me.ShowInTaskbar = True
                            perslist = Nothing
                        End If
                        ged_out = New screen_gedcom_out
                        ged_out.ShowInTaskbar = True : Me.ShowInTaskbar = False
                        dodialog(ged_out)
                        ' The privacy filter's marks hold for this write only.
                        For i = 1 To gsets.dc(1).numpersons : gsets.dc(1).pers(i).filtered = False : Next
                        For i = 1 To gsets.dc(1).numrelations : gsets.dc(1).fams(i).filtered = False : Next
                        Me.ShowInTaskbar = True
                        act = False
                        ged_out = Nothing : perslist = Nothing
                    ' Lets the user pick persons from data set 1 and write only them. The full set
                    ' is first kept in dc(0) and is put back at the end of the case.
                    Case 7
                        perslist = New screen_perslist
                        gsets.dc(0) = gsets.dc(1)
                        ' gedcomset is a Structure, so the copy shares its arrays: they are copied too,
                        ' down to the record lines, which the split removes in place.
                        gsets.dc(0).pers = gsets.dc(1).pers.Clone
                        gsets.dc(0).fams = gsets.dc(1).fams.Clone
                        For i = 1 To gsets.dc(1).numpersons
                            If gsets.dc(1).pers(i).recs IsNot Nothing Then gsets.dc(1).pers(i).recs = gsets.dc(1).pers(i).recs.Clone
                        Next
                        For i = 1 To gsets.dc(1).numrelations
                            If gsets.dc(1).fams(i).recs IsNot Nothing Then gsets.dc(1).fams(i).recs = gsets.dc(1).fams(i).recs.Clone
                        Next
                        ' Runs on the working copy; the persons it marks as filtered are the ones
                        ' kept below.
                        dodialog(perslist)
                        og = 1
                        ' An unmarked person gets "#" appended to its id so the family loop drops
                        ' it. A marked one keeps its id and has its mark cleared, so the later
                        ' write does not treat it as filtered.
                        For i = 1 To gsets.dc(og).numpersons
                            If gsets.dc(og).pers(i).filtered = False Then
                                gsets.dc(og).pers(i).id = gsets.dc(og).pers(i).id & "#"
                            Else
                                gsets.dc(og).pers(i).filtered = False
                            End If
                        Next
                        ' A family stays, with the members that stay, when two or more of them stay:
                        ' decodepersnum is negative for a person whose id got "#". With zero relations
                        ' the body never runs.
                        For i = 1 To gsets.dc(og).numrelations
                            ' r starts at 2, so the first record line of a family is never
                            ' examined or removed.
                            Dim members As Integer = 0, r As Integer = 2
                            Do While r <= gsets.dc(og).fams(i).numrecords
                                Select Case gsets.dc(og).fams(i).recs(r).tag
                                    ' Example: HUSB kept, WIFE dropped, CHIL kept. The WIFE line
                                    ' and its deeper lines go, members reaches 2 and the family
                                    ' stays. With only HUSB kept, members is 1 and the family id
                                    ' gets "#".
                                    Case gedtags.THUSB, gedtags.TWIFE, gedtags.TCHIL
                                        If gsets.dc(og).decodepersnum(gsets.dc(og).fams(i).recs(r).data, False) > 0 Then
                                            members += 1
                                        Else
                                            ' The line goes with the deeper lines under it.
                                            Do
                                                ' Removing at r leaves r on the next line, which the
                                                ' loop test checks for a level above 1.
                                                removegedcomrec(gsets.dc(og).fams(i).recs, r)
                                            Loop While r <= gsets.dc(og).fams(i).numrecords AndAlso gsets.dc(og).fams(i).recs(r).level > 1
                                            ' Offsets the r += 1 below, so the line that moved
                                            ' into position r is examined next.
                                            r -= 1
                                        End If
                                End Select
                                r += 1
                            Loop
                            If members < 2 Then
                                gsets.dc(og).fams(i).id = gsets.dc(og).fams(i).id & "#"
                            Else
                                gsets.dc(og).fams(i).filtered = False
                            End If
                        Next
                        gsets.dc(1).removeblanks()
                        ' When no person is left, nothing is written, but the full set is still
                        ' restored below.
                        If gsets.dc(1).numpersons > 0 Then
                            ' newfams is 1 only for this resolve call and is set back to -1 right
                            ' after it, so later code sees -1 again: a link to a family that did not
                            ' stay is removed.
                            newfams = 1
                            fread.resolverefsfase1(1, False)
                            newfams = -1
                            Me.ShowInTaskbar = True
                            If menu1.procopt_privfilter.Checked = True Then
                                ' Set so the filter screens run under option 6. Since it stays
                                ' non-negative, the main loop shows the menu again afterwards.
                                menu1.activeoption = 6
                                privacy.ShowInTaskbar = True : Me.ShowInTaskbar = False
                                privacy = New screen_filter : dodialog(privacy)
                                Me.ShowInTaskbar = True
                                perslist = New screen_perslist
                                perslist.ShowInTaskbar = True : Me.ShowInTaskbar = False
                                dodialog(perslist)
                                Me.ShowInTaskbar = True
                                perslist = Nothing
                            End If
                            ged_out = New screen_gedcom_out
                            ged_out.ShowInTaskbar = True : Me.ShowInTaskbar = False
                            dodialog(ged_out)
                            Me.ShowInTaskbar = True
                            act = False
                            ged_out = Nothing : perslist = Nothing
                        End If
                        ' Puts back the untouched copy saved at the start of the case, so later
                        ' menu choices see every person and family.
                        gsets.dc(1) = gsets.dc(0)
                    Case Else
                        Continue Do
                End Select
            Catch ex1 As Exception
                ' Logs the message and stack trace, plus the inner exception when one exists,
                ' before calling stopprog.
                logsconsolelog("Een fout weerhoudt het systeem ervan verder te gaan, gebruik de gegevens hieronder om de fout te melden" & vbCrLf & ex1.Message & ex1.StackTrace, fnumlog, Nothing, True, True)
                If ex1.InnerException IsNot Nothing Then
                    logsconsolelog(ex1.InnerException.ToString & vbCrLf & Environment.StackTrace, fnumlog, Nothing, True, True)
                End If
                stopprog(True)
            End Try

        Loop
    End Sub


    ''' <summary>
    ''' Sets screenres to 2 on closing unless it already holds 1, which is left unchanged.
    ''' </summary>
    Private Sub form1_closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        If screenres <> 1 Then screenres = 2
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Process.Start("mailto:author@genealogy.example")
    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Process.Start("iexplore.exe", "http://www.genealogy.example/gedcompare")
    End Sub

    ''' <summary>
    ''' The End statement stops the whole program at once rather than just closing this window.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        End
    End Sub
End Class
