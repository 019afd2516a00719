' Parses schema records into per-dataset state, shortens long-form tag names in single lines, and
' passes a parsed record array to the converter for its dialect. readftwschema reads consecutive
' input lines for dataset dsn and fills gsets.dc(dsn).ftwschemarecs. It returns the first line it
' does not consume, so the caller must handle that line next. maakkortetags rewrites one line in
' place. convertrecsin uses the dialect stored in gsets.dc(dsn) to choose either a dialect
' converter or a plain copy.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Partial Public Class readinput

    '================================================================================================================
    ' readftwschema
    '================================================================================================================
    Public Function readftwschema(ByVal dsn As Integer) As String
        Dim inputline As String
        Dim schemain As String
        With gsets.dc(dsn)
            ' Each call clears any earlier schema records. Slot 0 stays empty, so real records
            ' start at index 1.
            ReDim .ftwschemarecs(0)
            inputline = readinputline(dsn, channeldsn)
            ' The string comparison keeps reading while lines start with "2" or higher. The line
            ' that ends the loop has already been read and is handed back to the caller.
            Do While Left(inputline, 1) >= "2"
                ' Mid from position 3 drops the level digit and its space, so "2 ABC" gives "ABC".
                schemain = Mid(inputline, 3).Trim
                inputline = readinputline(dsn, channeldsn)
                ' Each level-3 line under a level-2 line adds one record, so one level-2 header
                ' can own several records.
                Do While Left(inputline, 1) = "3"
                    ReDim Preserve gsets.dc(dsn).ftwschemarecs(gsets.dc(dsn).ftwschemarecs.GetUpperBound(0) + 1)
                    .ftwschemarecs(.ftwschemarecs.GetUpperBound(0)).combinedlevels = schemain & " " & Mid(inputline, 3).Trim
                    ' The line after each level-3 line is always read as note text, without
                    ' checking its level. Its first seven characters are dropped.
                    .ftwschemarecs(.ftwschemarecs.GetUpperBound(0)).notetext = Mid(readinputline(dsn, channeldsn), 8).Trim
                    inputline = readinputline(dsn, channeldsn)
                Loop
            Loop
        End With
        ' An empty line also ends the loops, because Left of "" is "", which sorts below "2".
        Return inputline
    End Function
    '================================================================================================================
    'maak korte tags
    '================================================================================================================
    Public Sub maakkortetags(ByRef line As String)
        Dim plevel As String
        Dim ptype As String
        Dim pdata As String
        line = line.Trim
        ' A "@" as the third character marks a cross-reference id that follows a one-digit level
        ' and a space.
        Dim testchr As String = Mid(line, 3, 1)
        If testchr = "@" Then
            ' For a cross-reference line such as "0 @I1@ INDIVIDUAL", the "@" closing the id is at index 5,
            ' so plevel is "0 @I1@ " and ptype is "INDIVIDUAL", which becomes "INDI"; pdata stays
            ' empty.
            plevel = Left(line, line.IndexOf("@", 3) + 2)
            ptype = Mid(line, line.IndexOf("@", 3) + 3)
            pdata = ""
        Else
            ' For other lines, the level is taken as exactly the first two characters.
            plevel = Left(line, 2)
            ' A space after index 2 means data follows the tag. For "1 NAME John Smith", ptype is
            ' "NAME" and pdata is " John Smith". For "1 BIRTH", the last space is at index 1, so
            ' ptype is "BIRTH" and pdata is empty.
            If line.LastIndexOf(" ") > 2 Then
                ptype = Left(Mid(line, 3), Mid(line, 3).IndexOf(" "))
                pdata = Mid(Mid(line, 3), Mid(line, 3).IndexOf(" ") + 1)
            Else
                ptype = Mid(line, 3)
                pdata = ""
            End If
        End If
        ' Only exact matches are renamed, and any other tag passes through unchanged. "_MEDICAL"
        ' becomes a NOTE tag whose text "Medical data" comes before the line's own data.
        Select Case ptype
            Case "_MEDICAL"
                ptype = "NOTE Medical data"
            Case "_SEPARATED"
                ptype = "_SEPAR"
            Case "ADDRESS"
                ptype = "ADDR"
            Case "ADOPTION"
                ptype = "ADOP"
            Case "ALIAS"
                ptype = "ALIA"
            Case "BIRTH"
                ptype = "BIRT"
            Case "BURIAL"
                ptype = "BURI"
            Case "CHILD"
                ptype = "CHIL"
            Case "CONCATENATION"
                ptype = "CONC"
            Case "CONTINUED"
                ptype = "CONT"
            Case "DEATH"
                ptype = "DEAT"
            Case "EVENT"
                ptype = "EVEN"
            Case "FAMILY"
                ptype = "FAM"
            Case "FAMILY_CHILD"
                ptype = "FAMC"
            Case "FAMILY_SPOUSE"
                ptype = "FAMS"
            Case "HUSBAND"
                ptype = "HUSB"
            Case "INDIVIDUAL"
                ptype = "INDI"
            Case "MARRIAGE"
                ptype = "MARR"
            Case "OCCUPATIO"
                ptype = "OCCU"
            Case "PLACE"
                ptype = "PLAC"
            Case "SOURCE"
                ptype = "SOUR"
            Case "TITLE"
                ptype = "TITL"
        End Select
        ' When pdata is empty, the rebuilt line keeps a trailing space. For example, "1 BIRTH"
        ' becomes "1 BIRT ".
        line = plevel.Trim(" "c) & " " & ptype & " " & pdata.TrimStart()
    End Sub
    '================================================================================================================
    'convert each file to its native structure
    '================================================================================================================
    Public Function convertrecsin(ByRef recsin() As gedcomrec, ByVal dsn As Integer) As gedcomrec()
        Dim dummy() As gedcomrec
        ' Converters write into this 1001-slot array. The copy branches below resize it to match
        ' the input instead.
        ReDim dummy(1000)
        ' Only index 1 is checked, so element 0 is never examined. The first real record must be
        ' level 0, or the message is shown and error 4004 is raised.
        If recsin(1).level <> 0 Then
            MsgBox("The program can not finish the current de and will stop now" & ControlChars.Cr _
            & recsin(1).level & " " & Mid([Enum].GetName(GetType(gedtags), recsin(1).tag), 2) & " " & recsin(1).data)
            Err.Raise(4004)
        End If
        ' The dialect is compared in upper case, so any capitalisation of these names matches.
        Select Case gsets.dc(dsn).dialect.ToUpper
            Case "NONE", "GENERAL", "GEDCOMPARE", "GENERATED", "GF2", "OEDIPUS"
                ' Array.Copy needs dummy to hold all of recsin, so the ReDim first sizes dummy
                ' to the input's size.
                ReDim Preserve dummy(recsin.GetUpperBound(0))
                Array.Copy(recsin, dummy, recsin.Length)
            Case "FTW", "LEGACY"
                conv_in_FTW.conversion_in_FTW(gsets.dc(dsn).filename, recsin, dummy, dsn)
            Case "MELVILIN", "HANSSJAB"
                conv_in_melvilin.conversion_in_melvilin(gsets.dc(dsn).filename, recsin, dummy, dsn)
            Case "HAZADATA", "HAZA-DATA", "HAZA-21", "HAZA"
                ' This converter is passed dsn twice. The SDL, GDWIN and FAMYX converters get no
                ' dsn at all.
                conv_in_hazadatar.conversion_in_hazadata(gsets.dc(dsn).filename, recsin, dummy, dsn, dsn)
            Case "PRO-GEN", "PROGEN"
                conv_in_progen.conversion_in_progen(gsets.dc(dsn).filename, recsin, dummy, dsn)
            Case "SDL", "STAMBOOM DE LUXE"
                conv_in_SDL.conversion_in_SDL(gsets.dc(dsn).filename, recsin, dummy)
            Case "REUNION", "GENEAAL"
                conv_in_reunion.conversion_in_Reunion(gsets.dc(dsn).filename, recsin, dummy, dsn)
            Case "GDWIN", "GD-WIN"
                conv_in_gdwin.conversion_in_gdwin(gsets.dc(dsn).filename, recsin, dummy)
            Case "FAMYX"
                conv_in_famyx.conversion_in_famyx(gsets.dc(dsn).filename, recsin, dummy)
            ' IGI input is copied unchanged, the same as the generic dialects.
            Case "IGI"
                ReDim Preserve dummy(recsin.GetUpperBound(0))
                Array.Copy(recsin, dummy, recsin.Length)
            Case Else
                ' The flag is kept per dataset, so the unsupported-dialect notice is logged once
                ' per dataset. Each such call still falls back to a plain copy.
                If Not gsets.dc(dsn).dialunsupmsgdone Then
                    logsconsolelog("Input dialect " & gsets.dc(dsn).dialect & " unsupported. Using default syntax", fnumlog)
                    gsets.dc(dsn).dialunsupmsgdone = True
                End If
                ReDim Preserve dummy(recsin.GetUpperBound(0))
                Array.Copy(recsin, dummy, recsin.Length)
        End Select
        Return dummy
    End Function

    ''' <summary>
    ''' Handlers of this type take no arguments and return nothing.
    ''' </summary>
    Public Delegate Sub finishedEventHandler()
End Class
