' Starts the program and holds its shared forms and the three gedcomset data sets. main first
' takes an exclusive lock on a file so that only one instance runs. It then loops forever:
' initobjects resets all state and the splash dialog is shown again. initobjects closes every open
' file number, reopens the lock, rebuilds the data sets, reads file names from the ini file in
' inidir and recreates the main forms, so each pass starts from new objects.
Imports gedcompare_7._3.Sort_Merge

Module Module1
    Public perslist As screen_perslist, famslist As screen_famslist, currentbounds As System.Drawing.Rectangle, currentx As Integer = -1, currenty As Integer = 0, currentwidth As Integer = 0 _
    , currentheight As Integer = 0, dupl_opts As screen_dispdiv, ged_out As screen_gedcom_out, conv_opt As screen_opts_conv _
    , multopt As Screen_multopt, menu1 As screen_menu, files As screen_files, dups2 As dupl2, keuzes As updatekeuzes, fread As readinput, details As screen_details
    Public vertaal As New screen_vertaal
    Public splash As New screen_splash
    Public privacy As New screen_filter, g As gsets, dataset11 As New Dataset1
    Public Class gsets
        ''' <summary>
        ''' Data sets 0 to 2, each built with its own index; initobjects replaces all three on every
        ''' pass.
        ''' </summary>
        Public Shared dc() As gedcomset = {New gedcomset(0), New gedcomset(1), New gedcomset(2)}
    End Class
    Private lockfile As String = ""
    <STAThread()> _
    Public Sub main()

        Try
            lockfile = IO.Path.GetFullPath("textfile1.txt")
            ' LockReadWrite makes this open fail while another instance holds the file, and the
            ' Catch then ends the process with a message that only one copy may run.
            FileOpen(99, lockfile, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
        Catch ex As Exception
            MsgBox("Er mag maar één exemplaar van het programma tegelijk draaien")
            End
        End Try
        sizenow.Height = 580
        sizenow.Width = 800
        locationnow.X = 1 : locationnow.Y = 1
        ' Each pass resets all state first; the loop has no exit of its own.
        Do
            initobjects()

            splash.ShowDialog()
        Loop
    End Sub
    Sub initobjects()
        ' Closes every file opened with FileOpen, then opens file 99 from main again with its lock.
        FileClose()
        ' lockfile is empty only before main has set it.
        If lockfile <> "" Then FileOpen(99, lockfile, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
        fread = New readinput
        If inidir = "" Then inidir = CurDir()
        gsets.dc(0) = New gedcomset(0)
        gsets.dc(1) = New gedcomset(1)
        gsets.dc(2) = New gedcomset(2)
        tempfile = inidir + "\displaydetails.html"
        fnameini = inidir + "\gedcompare.ini"
        filename1 = gedini.getvalue("filename1", fnameini)
        filename2 = gedini.getvalue("filename2", fnameini)
        filenamekeuzes = gedini.getvalue("filenamekeuzes", fnameini)
        filenamerep = gedini.getvalue("filenamerep", fnameini)
        ' Both Nothing and an empty ini value fall back to the default report name in inidir; the
        ' log name below follows the same rule.
        If filenamerep Is Nothing Then
            filenamerep = inidir + "\gedcompare.report.htm"
        End If
        If filenamerep = "" Then filenamerep = inidir + "\gedcompare.report.htm"
        filenamelog = gedini.getvalue("filenamelog", fnameini)
        If filenamelog Is Nothing Then
            filenamelog = inidir + "\gedcompare.log.htm"
        End If
        If filenamelog = "" Then filenamelog = inidir + "\gedcompare.log.htm"
        logsopenfiles(True, True)
        taalnaam = "Nederlands" : taalnaamgedcom = "Nederlands"
        filenametaal = inidir + "\lang.nederlands.ini"
        filenamegedcomtaal = inidir + "\gedcom.lang.nederlands.ini"
        gedouttext = taalfile.getstringarrayvalues("_gedouttext")
        lm = taalfile.getstringarrayvalues("lmlitterals")
        pastinit = True
        ' Placeholder first names, and full names in GEDCOM slash form, are stored in the two
        ' lists.
        verbodenvoornamen.add("n.n.") : verbodenvoornamen.add("Nn") : verbodenvoornamen.add("N.n.") : verbodenvoornamen.add("N.N.") : verbodenvoornamen.add("NN") : verbodenvoornamen.add("N.") : verbodenvoornamen.add("?")
        verbodennamen.add("n.n.") : verbodennamen.add("Nn/Nn/") : verbodennamen.add("N.n./N.n./") : verbodennamen.add("N.N./N.N./") : verbodennamen.add("N/N/") : verbodennamen.add("N./N./") : verbodennamen.add("?") : verbodennamen.add("?/?/") : verbodennamen.add("/- -/")
        splash = New screen_splash
        menu1 = New screen_menu
        files = New screen_files
        dups2 = New dupl2
        multopt = New Screen_multopt
    End Sub

End Module
