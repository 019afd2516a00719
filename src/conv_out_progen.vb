' Rewrites an array of GEDCOM records into a new array for the output dialect, one level-0 record
' and its children at a time. conversion_out_progen walks recsin, builds each record's tag path
' (such as "INDI BIRT DATE") in the level and totallevel arrays, and picks a handler by that path.
' Every handler takes the input index i and the output index j by reference. It writes zero or
' more records at j, moves j past them, and leaves i on the last input record it consumed, so the
' loop's own increment reaches the next unhandled record. Handlers share module state: dsn picks
' the gsets.dc entry used to expand pointers, procdate reports date qualifiers through
' datanotetext, and indiid carries the current INDI id to the FAMS NOTE handler. Options left at
' -1 are asked for through getparameter at first use and then kept for later calls.
#Region "Options and imports"

Option Explicit On

#End Region

Module conv_out_progen
#Region "Declarations "

    ''' <summary>
    ''' Level of the record being dispatched. It indexes level and totallevel, so it must stay
    ''' within 0 to 9.
    ''' </summary>
    Private currentlevel As Integer
    ''' <summary>
    ''' Copied from dsnin at the start of each conversion. It selects the gsets.dc entry that
    ''' proc_indiobje, proc_sour and proc_indiresi use to expand pointer records, and it is passed
    ''' to famspartnername.
    ''' </summary>
    Private dsn As Integer
    ''' <summary>
    ''' Output slot of procdate: it is cleared on every call and then holds a qualifier label plus
    ''' the formatted date, or stays empty. Callers must read it straight after their own procdate
    ''' call, because the next call overwrites it.
    ''' </summary>
    Private datanotetext As String
    Private indiid As String
    Private Const modnum As Integer = 22
    Private numfamnotes As Integer = 0
    ''' <summary>
    ''' level(n) holds the tag name, without its first character, of the latest record seen at level
    ''' n. With bounds 0 to 9, a record at level 10 or deeper indexes past the array and ends in the
    ''' Catch block.
    ''' </summary>
    Private level(9) As String
    ''' <summary>
    ''' totallevel(n) is the space-joined path from the level-0 record down to level n. Only entries
    ''' up to currentlevel belong to the current record; deeper entries are left over from earlier
    ''' records.
    ''' </summary>
    Private totallevel(9) As String
#End Region

    ''' <summary>
    ''' Fills recsout from recsin and trims it to the records written. Both arrays are used from
    ''' index 1, so element 0 of recsout stays empty. recsout gets a fixed upper bound of 1000, so
    ''' writing more records than that raises an exception, which the Catch block logs before
    ''' calling stopprog.
    ''' </summary>
    Public Sub conversion_out_progen(ByRef fsname As String, ByRef recsin() As commonconstandstrucs.gedcomrec, ByRef recsout() As commonconstandstrucs.gedcomrec, ByRef seqnum As Integer, ByVal dsnin As Integer)
#Region "Declarations "

        Dim i, j As Integer
#End Region
        ' Any exception raised by a handler, including an index past the end of recsout or of the
        ' note buffers, lands in the Catch block below.
        Try
            ' optsetout at -1 means no option set has been chosen, so the option values are loaded
            ' from the ini file before any handler reads them.
            If optsetout = -1 Then getinidata()
            dsn = dsnin
            ' The new array is created before the Nothing check, so a call with no input returns
            ' 1001 empty slots that are never trimmed.
            ReDim recsout(1000)
            If recsin Is Nothing Then Exit Sub
            ' The first input record must be a level-0 record. Otherwise the general error text is
            ' shown with that record's level, tag and data, and stopprog(False) is called.
            If 0 <> recsin(1).level Then
                MsgBox(taalfile.getvalue("_Generalerrormessage", Nothing) & vbCr & CStr(recsin(1).level) & " " & Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(1).tag), 2) & " " & recsin(1).data)
                stopprog(False)
            End If
            ' i reads recsin and j writes recsout; both start at 1, and handlers move them on.
            i = 1
            j = 1
            ' GetUpperBound is read again on every pass, so records that handlers insert into
            ' recsin (expanded pointers, or the TYPE child added for ORDI) are visited as well.
            Do While i <= recsin.GetUpperBound(0)
                ' Handlers compare, Split and Mid the data freely, so Nothing is turned into an
                ' empty string first.
                If recsin(i).data Is Nothing Then recsin(i).data = ""
                currentlevel = recsin(i).level
                If (currentlevel = 0) Then
                    ' Mid(..., 2) removes the first character of the enum member name, so a record
                    ' tagged TBIRT contributes "BIRT" to the path.
                    level(0) = Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(i).tag), 2)
                    totallevel(0) = level(0)
                Else
                    level(currentlevel) = Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(i).tag), 2)
                    ' Each path extends its parent's path: INDI at level 0, then BIRT at level 1,
                    ' then DATE at level 2 gives "INDI BIRT DATE". A record that jumps more than
                    ' one level below its predecessor is joined to a stale parent entry.
                    totallevel(currentlevel) = totallevel(currentlevel - 1) & " " & level(currentlevel)
                End If
                ' The upper-cased path is matched against exact labels. Cases with an empty body
                ' write nothing for that record. They cover children that their parent's handler
                ' has already read, and level-0 records that are left out of the output. Paths not
                ' named at all fall through to Case Else.
                Select Case totallevel(currentlevel).ToUpper
                    Case Is = "FAM"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "FAM WITN"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "FAM CHIL"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "FAM CHIL NOTE"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "FAM DIV"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "FAM DIV CAUS"
                        ' A divorce cause is not kept as a CAUS record; proc_divcaus turns it into
                        ' a level-2 NOTE.
                        Call proc_divcaus(i, j, recsin, recsout)
                    Case Is = "FAM DIV DATE"
                        ' Dates go through proc_date, which rewrites them as dd-MM-yyyy and may
                        ' add a qualifier NOTE.
                        Call proc_date(i, j, recsin, recsout)
                    Case Is = "FAM DIV NOTE"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "FAM DIV PLAC"
                        ' The divorce place is written as a level-2 NOTE phrase, not as a PLAC
                        ' record.
                        Call proc_divplac(i, j, recsin, recsout)
                    Case Is = "FAM DIV SOUR"
                        Call proc_sour(i, j, recsin, recsout, False)
                    Case Is = "FAM EVEN"
                        ' proc_even reads all of this event's children and leaves i on the last
                        ' one, so the empty EVEN child cases below write nothing when they are
                        ' reached.
                        Call proc_even(i, j, recsin, recsout)
                    Case Is = "FAM EVEN DATE"
                    Case Is = "FAM EVEN NOTE"
                    Case Is = "FAM EVEN PLAC"
                    Case Is = "FAM EVEN TYPE"
                    Case Is = "FAM HUSB"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "FAM HUSB NOTE"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "FAM MARB"
                        ' MARB and MARL share one handler; proc_fammarb_prg only calls
                        ' proc_fammarl_prg with ismarb set to True.
                        Call proc_fammarb_prg(i, j, recsin, recsout)
                    Case Is = "FAM MARB DATE"
                    Case Is = "FAM MARB NOTE"
                    Case Is = "FAM MARB PLAC"
                    Case Is = "FAM MARB SOUR"
                    Case Is = "FAM MARB TYPE"
                    Case Is = "FAM MARB WITN"
                    Case Is = "FAM MARL"
                        ' proc_fammarl_prg always ends with i on the last descendant of the MARL
                        ' record, so the MARL child paths below write nothing when reached.
                        Call proc_fammarl_prg(i, j, recsin, recsout, False)
                    Case Is = "FAM MARL DATE"
                    Case Is = "FAM MARL NOTE"
                    Case Is = "FAM MARL PLAC"
                    Case Is = "FAM MARL SOUR"
                    Case Is = "FAM MARL TYPE"
                    Case Is = "FAM MARL WITN"
                    Case Is = "FAM ORDI"
                        ' ORDI is rewritten in place as MARR. Record i+1 is then filled as a
                        ' level-2 TYPE child with the fixed text "Religous".
                        recsin(i).tag = commonconstandstrucs.gedtags.TMARR
                        Call insertgedcomrec(recsin, i + 1, -1, 1)
                        recsin(i + 1).level = 2
                        recsin(i + 1).tag = commonconstandstrucs.gedtags.TTYPE
                        recsin(i + 1).data = "Religous"
                        ' Stepping i back makes the loop increment land on the same index again.
                        ' The record, now tagged MARR, goes through proc_marr, which reads the TYPE
                        ' child as its label; "RELIGOUS" matches neither CIVIL nor RELIGIOUS, so MARC
                        ' is written.
                        i = i - 1
                    Case Is = "FAM MARR"
                        ' proc_marr collects DATE, PLAC, TYPE, SOUR, NOTE and WITN children itself
                        ' and writes them after the marriage tag it chooses.
                        Call proc_marr(i, j, recsin, recsout)
                    Case Is = "FAM MARR DATE"
                    Case Is = "FAM MARR NOTE"
                    Case Is = "FAM MARR PLAC"
                    Case Is = "FAM MARR RELI"
                    Case Is = "FAM MARR SOUR"
                    Case Is = "FAM MARR TYPE"
                    Case Is = "FAM NOTE"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "FAM SOUR"
                        Call proc_sour(i, j, recsin, recsout, False)
                    Case Is = "FAM TYPE"
                    Case Is = "FAM WIFE"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "FAM WIFE NOTE"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "HEAD"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "HEAD CHAR"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "HEAD DATE"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "HEAD GEDC"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "HEAD GEDC FORM"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "HEAD GEDC VERS"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "HEAD SOUR"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "HEAD SOUR CORP"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "HEAD SOUR CORP ADDR"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "HEAD SOUR NAME"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "HEAD SOUR VERS"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "HEAd SUBM"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI"
                        ' Mid with length Len - 2 removes the first and last characters, so "@I5@"
                        ' becomes "I5". Data shorter than two characters gives a negative length,
                        ' which raises an exception and ends in the Catch block.
                        indiid = Mid(recsin(i).data, 2, Len(recsin(i).data) - 2)
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI ADOP"
                        ' The adoption and its children come out as a single level-1 NOTE with
                        ' CONT lines.
                        Call proc_indiadop(i, j, recsin, recsout)
                    Case Is = "INDI ADOP NOTE"
                    Case Is = "INDI ADOP PLAC"
                    Case Is = "INDI ADOP DATE"
                    Case Is = "INDI ADOP SOUR"
                    Case Is = "INDI ADOP TYPE"
                    Case Is = "INDI ALIA"
                    Case Is = "INDI BIRT"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI BIRT DATE"
                        Call proc_date(i, j, recsin, recsout)
                    Case Is = "INDI BIRT NOTE"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI BIRT PLAC"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI BIRT SOUR"
                        Call proc_sour(i, j, recsin, recsout, False)
                    Case Is = "INDI BIRT TIME"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI BIRT TYPE"
                        ' Only a STILLBORN type gets text; the result is always a level-2 NOTE,
                        ' not a TYPE record.
                        Call proc_birttype(i, j, recsin, recsout)
                    Case Is = "INDI BIRT WITN"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI BURI"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI BURI DATE"
                        Call proc_date(i, j, recsin, recsout)
                    Case Is = "INDI BURI NOTE"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI BURI PLAC"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI BURI SOUR"
                        Call proc_sour(i, j, recsin, recsout, False)
                    Case Is = "INDI CHR"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI CHR DATE"
                        Call proc_date(i, j, recsin, recsout)
                    Case Is = "INDI CHR NOTE"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI CHR PLAC"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI CHR RELI"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI CHR WITN"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI CHR SOUR"
                        Call proc_sour(i, j, recsin, recsout, False)
                    Case Is = "INDI BAPM"
                        ' BAPM becomes a level-1 CHR record without data. Its children are still
                        ' dispatched under the INDI BAPM paths, so they follow the CHR in the
                        ' output.
                        Call proc_bapm(i, j, recsin, recsout)
                    Case Is = "INDI BAPM DATE"
                        Call proc_date(i, j, recsin, recsout)
                    Case Is = "INDI BAPM NOTE"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI BAPM PLAC"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI BAPM RELI"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI BAPM SOUR"
                        Call proc_sour(i, j, recsin, recsout, False)
                    Case Is = "INDI CREM"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI CREM DATE"
                        Call proc_date(i, j, recsin, recsout)
                    Case Is = "INDI CREM NOTE"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI CREM PLAC"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI CREM SOUR"
                        Call proc_sour(i, j, recsin, recsout, False)
                    Case Is = "INDI DEAT"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI DEAT CAUS"
                        ' The cause of death becomes a level-2 NOTE phrase.
                        Call proc_deatcaus(i, j, recsin, recsout)
                    Case Is = "INDI DEAT DATE"
                        Call proc_date(i, j, recsin, recsout)
                    Case Is = "INDI DEAT NOTE"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI DEAT PLAC"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI DEAT SOUR"
                        Call proc_sour(i, j, recsin, recsout, False)
                    Case Is = "INDI DEAT TIME"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI DEAT TYPE"
                        ' The death type becomes a level-2 NOTE phrase.
                        Call proc_deattype(i, j, recsin, recsout)
                    Case Is = "INDI EVEN"
                        Call proc_even(i, j, recsin, recsout)
                    Case Is = "INDI EVEN DATE"
                    Case Is = "INDI EVEN NOTE"
                    Case Is = "INDI EVEN PLAC"
                    Case Is = "INDI EVEN SOUR"
                    Case Is = "INDI EVEN TYPE"
                    Case Is = "INDI FAMC"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI FAMC NOTE"
                        ' FAMC NOTE and FAMC PEDI both become a level-1 NOTE; PEDI "ADOPTED" gets
                        ' a fixed text in place of its value.
                        Call proc_indifamcnotepedi(i, j, recsin, recsout)
                    Case Is = "INDI FAMC PEDI"
                        Call proc_indifamcnotepedi(i, j, recsin, recsout)
                    Case Is = "INDI FAMS"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI FAMS NOTE"
                        ' The FAMS note gets the partner's name added in front, looked up through
                        ' the family that the FAMS line points to.
                        Call proc_indifamsnote(i, j, recsin, recsout)
                    Case Is = "INDI NAME"
                        ' proc_name reads the NAME's children itself, so the NAME child paths
                        ' below write nothing when reached.
                        Call proc_name(i, j, recsin, recsout)
                    Case Is = "INDI NAME NICK"
                    Case Is = "INDI NAME ALIA"
                    Case Is = "INDI NAME NICK"
                    Case Is = "INDI NAME NOTE"
                    Case Is = "INDI NOTE"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI OBJE"
                        ' Pointer objects are expanded first, and then the whole OBJE is folded
                        ' into one level-1 _TYPE record.
                        Call proc_indiobje(i, j, recsin, recsout)
                    Case Is = "INDI OBJE FILE"
                    Case Is = "INDI OBJE FORM"
                    Case Is = "INDI OBJE NOTE"
                    Case Is = "INDI OBJE TITL"
                    Case Is = "INDI OCCU"
                        ' The occupation record itself is passed on. Its date, place, notes and
                        ' sources are only folded into a NOTE when there is something to report.
                        Call proc_occu(i, j, recsin, recsout)
                    Case Is = "INDI OCCU DATE"
                    Case Is = "INDI OCCU NOTE"
                    Case Is = "INDI OCCU PLAC"
                    Case Is = "INDI OCCU SOUR"
                    Case Is = "INDI PATR"
                        ' PATR is written as OCCU with the same level and data.
                        Call proc_patr(i, j, recsin, recsout)
                    Case Is = "INDI _PATR"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI REFN"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI RELI"
                        ' The religion is passed on, and its date, notes and sources may be folded
                        ' into a NOTE.
                        Call proc_reli(i, j, recsin, recsout)
                    Case Is = "INDI RELI DATE"
                    Case Is = "INDI RELI SOUR"
                    Case Is = "INDI RELI NOTE"
                    Case Is = "INDI RESI"
                        ' proc_indiresi expands a RESI pointer and rebuilds the residence with a
                        ' fixed set of output tags.
                        Call proc_indiresi(i, j, recsin, recsout)
                    Case Is = "INDI RESI ADDR"
                    Case Is = "INDI RESI ADDR CITY"
                    Case Is = "INDI RESI ADDR CONT"
                    Case Is = "INDI RESI ADDR CTRY"
                    Case Is = "INDI RESI CITY"
                    Case Is = "INDI RESI CONT"
                    Case Is = "INDI RESI CTRY"
                    Case Is = "INDI RESI DATE"
                    Case Is = "INDI RESI NOTE"
                    Case Is = "INDI RESI PHON"
                    Case Is = "INDI RESI PLAC"
                    Case Is = "INDI RESI ROLE"
                    Case Is = "INDI RESI SOUR"
                    Case Is = "INDI RESI POST"
                    Case Is = "INDI RESI ZIP"
                    Case Is = "INDI RIN"
                    Case Is = "INDI SEX"
                        ' A female sex value "F" is written as "V"; other values pass unchanged.
                        Call proc_sex(i, j, recsin, recsout)
                    Case Is = "INDI TITL"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "INDI SOUR"
                        Call proc_sour(i, j, recsin, recsout, False)
                    Case Is = "INDI SOUR DATE"
                    Case Is = "INDI SOUR NOTE"
                    Case Is = "INDI SOUR PAGE"
                    Case Is = "INDI SOUR REFN"
                    Case Is = "INDI SOUR REPO"
                    Case Is = "INDI SOUR REPO CALN"
                    Case Is = "INDI SOUR REPO SUBJ"
                    Case Is = "INDI SOUR REPO CLAS"
                    Case Is = "INDI SOUR REPO CALN ITEM"
                    Case Is = "INDI SOUR REPO KIND"
                    Case Is = "INDI SOUR REPO NAME"
                    Case Is = "INDI SOUR PLAC"
                    Case Is = "INDI SOUR TITL"
                    ' Level-0 NOTE, OBJE, RESI and SOUR records, and the children listed with
                    ' them, write nothing. A child path not listed here, such as another tag under
                    ' a level-0 SOUR, reaches Case Else and is passed on.
                    Case Is = "NOTE"
                    Case Is = "NOTE NOTE"
                    Case Is = "OBJE"
                    Case Is = "OBJE FILE"
                    Case Is = "OBJE FORM"
                    Case Is = "OBJE NOTE"
                    Case Is = "OBJE TITL"
                    Case Is = "RESI"
                    Case Is = "RESI ADDR"
                    Case Is = "RESI CONT"
                    Case Is = "RESI CTRY"
                    Case Is = "RESI DATE"
                    Case Is = "RESI PHON"
                    Case Is = "RESI PLAC"
                    Case Is = "RESI POST"
                    Case Is = "RESI NOTE"
                    Case Is = "SOUR"
                    Case Is = "SOUR DATE"
                    Case Is = "SOUR NOTE"
                    Case Is = "SOUR PLAC"
                    Case Is = "SOUR REFN"
                    Case Is = "SOUR REPO"
                    Case Is = "SOUR REPO CALN"
                    Case Is = "SOUR REPO CALN ITEM"
                    Case Is = "SOUR REPO CALN PAGE"
                    Case Is = "SOUR REPO KIND"
                    Case Is = "SOUR REPO NAME"
                    Case Is = "SOUR TEXT"
                    Case Is = "SOUR TEXT CONT"
                    Case Is = "SOUR TITL"
                    Case Is = "SOUR KIND"
                    ' Submitter records and the children listed here are passed on unchanged
                    ' through recnochange.
                    Case Is = "SUBM"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "SUBM ADDR"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "SUBM ADDR CONT"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "SUBM ADDR PHON"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "SUBM CHAR"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "SUBM GEDC"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "SUBM GEDC VERS"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "SUBM NAME"
                        Call recnochange(i, j, recsin, recsout)
                    Case Is = "SUBM SCHEMA"
                        Call recnochange(i, j, recsin, recsout)
                    ' The level-0 TRLR record matches an empty case, so it is not written by this
                    ' loop.
                    Case Is = "TRLR"
                    ' These tags are first handed to procmelvilinspecials with their full path.
                    ' They are then also copied through recnochange, using the same i and j as
                    ' returned by the first call.
                    Case Is = "INDI ASSO", "INDI _INQUBIRT", _
                    "INDI _INQURELA", "INDI _INQUCHIL", "INDI _INQUDEAT", _
                    "INDI _INQUVAR1" _
                    , "INDI _INQUVAR2", "INDI _INQUVAR3", "INDI _INQUVAR1CAT", _
                    "INDI _INQUVAR2CAT", "INDI _INQUVAR3CAT", "INDI _HIDENOTE", _
                    "INDI _PRIVATE", "INDI _NOCHECK", "INDI _BOLD", "INDI _ITALIC", _
                    "INDI _UNDERLINE", "INDI _COLOR", "INDI _NOCOLOR", "INDI _REFERENCE", _
                    "FAM HUSB _QUAY", "FAM CHIL _QUAY", "FAM CHIL _QUAY"
                        Call procmelvilinspecials(i, j, recsin, recsout, totallevel(currentlevel))
                        Call recnochange(i, j, recsin, recsout)
                    ' Any path with no label of its own is handed to recnochange as it stands.
                    Case Else
                        Call recnochange(i, j, recsin, recsout)
                End Select
                ' Handlers leave i on the last record they consumed, so this step moves on to the
                ' first record not yet handled.
                i = i + 1
            Loop
            ' j is one past the last written record, so j - 1 is the new upper bound and the
            ' unused slots up to 1000 are dropped.
            ReDim Preserve recsout(j - 1)
        Catch ex As Exception

            ' The message and stack trace go to the log through fnumlog, followed by the inner
            ' exception when there is one, and then stopprog(True) is called.
            logsconsolelog("Een fout weerhoudt het systeem ervan verder te gaan, gebruik de gegevens hieronder om de fout te melden" & vbCrLf & _
                           ex.Message & ex.StackTrace, fnumlog, Nothing, True, True)
            If Not ex.InnerException Is Nothing Then
                logsconsolelog(ex.InnerException.ToString & vbCrLf & System.Environment.StackTrace, fnumlog, Nothing, True, True)
            End If
            Call stopprog(True)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the NAME on, then adds GIVN and SURN records under it and turns the NAME's NOTE
    ''' children into level-1 notes. The name parts are found by scanning onward from the enclosing
    ''' level-0 record to the upper bound of recsin. Each NAME, GIVN or SURN record met on the way
    ''' yields one output record.
    ''' </summary>
    Private Sub proc_name(ByRef i As Integer, ByRef j As Integer, _
                          ByRef recsin() As commonconstandstrucs.gedcomrec, _
                          ByRef recsout() As commonconstandstrucs.gedcomrec)
        Dim indi As Integer
        Call recnochange(i, j, recsin, recsout)
        ' Walks back to the level-0 record that owns this NAME. Index 0 also stops the walk, so it
        ' cannot run off the front of the array.
        indi = i - 1
        Do Until indi <= 0
            If recsin(indi).level = 0 Then Exit Do
            indi = indi - 1
        Loop
        ' This scan has no stop at a level-0 record and runs to the upper bound of recsin.
        Do Until indi > recsin.GetUpperBound(0)
            Select Case recsin(indi).tag
                Case commonconstandstrucs.gedtags.TGIVN, commonconstandstrucs.gedtags.TNAME
                    ' The new record sits one level below the NAME, so a level-1 NAME gets level-2
                    ' GIVN and SURN records.
                    recsout(j).level = recsin(i).level + CByte(1)
                    recsout(j).tag = commonconstandstrucs.gedtags.TGIVN
                    ' The given names only: a NAME's surname between slashes stays out.
                    recsout(j).data = Split(recsin(indi).data, "/")(0).Trim
                    j = j + 1
                Case commonconstandstrucs.gedtags.TSURN
                    recsout(j).level = recsin(i).level + CByte(1)
                    recsout(j).tag = commonconstandstrucs.gedtags.TSURN
                    recsout(j).data = recsin(indi).data
                    j = j + 1
            End Select
            indi = indi + 1
        Loop
        ' Second pass, over the NAME's own children: each NOTE is written as a level-1 NOTE with
        ' the "(naam) " prefix, and every other child is dropped.
        i = i + 1
        Do Until i > recsin.GetUpperBound(0)
            If recsin(i).level = 1 Then
                ' Stopping on a level-1 record, i steps back once, so the main loop's increment
                ' lands on that record and it is dispatched normally.
                i = i - 1
                Exit Do
            End If
            If recsin(i).tag = commonconstandstrucs.gedtags.TNOTE Then
                recsout(j).level = 1
                recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
                recsout(j).data = "(naam) " & recsin(i).data
                j = j + 1
            End If
            i = i + 1
        Loop
    End Sub
    Private Sub proc_patr(ByRef i As Integer, ByRef j As Integer, _
                          ByRef recsin() As commonconstandstrucs.gedcomrec, _
                          ByRef recsout() As commonconstandstrucs.gedcomrec)
        ' Copies the whole record, including level and data, and changes only the tag.
        recsout(j) = recsin(i)
        recsout(j).tag = commonconstandstrucs.gedtags.TOCCU
        j = j + 1
    End Sub
    Private Sub proc_sex(ByRef i As Integer, ByRef j As Integer, _
                               ByRef recsin() As commonconstandstrucs.gedcomrec, _
                               ByRef recsout() As commonconstandstrucs.gedcomrec)
        recsout(j) = recsin(i)
        ' The comparison is exact and case-sensitive, so "f", "M" or "U" pass unchanged.
        If recsout(j).data = "F" Then recsout(j).data = "V"
        j = j + 1
    End Sub
    ''' <summary>
    ''' Expands a pointer OBJE in place, then writes one level-1 _TYPE record. Its text is a
    ''' fixed label followed by FORM, FILE and TITL phrases and any _TYPE child text, so the
    ''' OBJE children themselves are not written.
    ''' </summary>
    Private Sub proc_indiobje(ByRef i As Integer, ByRef j As Integer, _
                        ByRef recsin() As commonconstandstrucs.gedcomrec, _
                        ByRef recsout() As commonconstandstrucs.gedcomrec)
        Dim recnos As Integer
        Dim idrefs As String
        Dim multimedrecs() As commonconstandstrucs.gedcomrec
        ' Only data ending in "@" is treated as a pointer. The key starts at the first "@" and
        ' gets " OBJE" appended; an OBJE record retries with " PHOTO" when nothing is
        ' found.
        If Right(recsin(i).data, 1) = "@" Then
            ' Only the text from the first "@" onward is used, so "@O3@" gives the key "@O3@
            ' OBJE".
            idrefs = Mid(recsin(i).data, InStr(recsin(i).data, "@")) & " OBJE"
            Dim k As Integer
            With gsets.dc(dsn)
                Dim recnum As Object = .decoderefsnum(idrefs, False)
                ' The retry with " PHOTO" applies only to OBJE records, and it uses the full data
                ' rather than the text from the first "@".
                If recnum = 0 And recsin(i).tag = commonconstandstrucs.gedtags.TOBJE Then
                    idrefs = recsin(i).data & " PHOTO"
                    recnum = .decoderefsnum(idrefs, False)
                End If
                ' Elements from index 2 of the returned records are inserted right after i. Their
                ' levels are shifted by the OBJE's level, so a level-1 child under a level-1 OBJE
                ' becomes level 2.
                multimedrecs = .refsrecs(CInt(recnum), True, dialect_out)
                ' The pointer text is cleared, because the expanded children now carry the
                ' object's content.
                recsin(i).data = ""
                For k = 2 To multimedrecs.GetUpperBound(0)
                    Call insertgedcomrec(recsin, i + k - 1, -1, 1)
                    recsin(i + k - 1) = multimedrecs(k)
                    recsin(i + k - 1).level = CByte(multimedrecs(k).level + recsin(i).level)
                Next k
            End With
        End If
        ' The children of the OBJE are scanned up to the first record at its level or above.
        recnos = i + 1
        recsout(j).level = 1
        recsout(j).tag = commonconstandstrucs.gedtags.T_TYPE
        ' The output starts with a fixed label, and each FORM, FILE or TITL child adds a phrase
        ' built by varinlitteral.
        recsout(j).data = upfirst(gedouttext(115))
        Do Until recnos > recsin.GetUpperBound(0)
            If recsin(recnos).level <= recsin(i).level Then Exit Do
            Select Case recsin(recnos).tag
                Case commonconstandstrucs.gedtags.TFORM
                    recsout(j).data = recsout(j).data & varinlitteral(upfirst(gedouttext(116)), recsin(recnos).data)
                Case commonconstandstrucs.gedtags.TFILE
                    recsout(j).data = recsout(j).data & varinlitteral(upfirst(gedouttext(117)), recsin(recnos).data)
                Case commonconstandstrucs.gedtags.TTITL
                    recsout(j).data = recsout(j).data & varinlitteral(upfirst(gedouttext(118)), recsin(recnos).data)
                Case commonconstandstrucs.gedtags.T_TYPE
                    recsout(j).data = recsout(j).data & recsin(recnos).data & " "
            End Select
            recnos = recnos + 1
        Loop
        ' i is left on the last child, so all of them are skipped by the main loop; exactly one
        ' record is written.
        i = recnos - 1
        j = j + 1
    End Sub
    Private Sub proc_even(ByRef i As Integer, ByRef j As Integer, _
                                ByRef recsin() As commonconstandstrucs.gedcomrec, _
                                ByRef recsout() As commonconstandstrucs.gedcomrec)
        ' Handles FAM EVEN and INDI EVEN. TYPE, DATE and PLAC go into a level-1 EVEN text, each
        ' NOTE into a CONT line, and each line that proc_sour writes for a SOUR child into a
        ' further CONT line.
        Dim tekstout As String
        Dim even, type As String
        Dim note, note_t() As String
        Dim datatext, plactext As String
        Dim sour() As String
        Dim eve, sou, sou1, recstart As Integer
        tekstout = ""
        even = ""
        ' Notes are kept in a fixed buffer with indices 1 to 150, so a 151st note under one event
        ' raises an exception.
        ReDim note_t(150)
        datatext = ""
        plactext = ""
        ReDim sour(0)
        sou = 0
        eve = i + 1
        ' The scan ends at the next record at the event's own level.
        Do Until eve > recsin.GetUpperBound(0)
            If recsin(eve).level = recsin(i).level Then Exit Do
            Select Case recsin(eve).tag
                Case commonconstandstrucs.gedtags.TTYPE
                    ' If there is no TYPE child, type stays Nothing, which compares equal to ""
                    ' below, so no type phrase is added.
                    type = recsin(eve).data
                Case commonconstandstrucs.gedtags.TDATE
                    datatext = recsin(eve).data
                Case commonconstandstrucs.gedtags.TPLAC
                    plactext = recsin(eve).data
                Case commonconstandstrucs.gedtags.TSOUR
                    ' proc_sour is used only to render the source. It writes at j and moves eve to
                    ' the source's last child, so the outer scan skips those children.
                    recstart = j
                    Call proc_sour(eve, j, recsin, recsout, False)
                    ' Each record that proc_sour wrote becomes its own entry, its data followed by
                    ' ", ". A SOUR record plus its summary NOTE therefore gives two entries.
                    For sou1 = recstart To j - 1
                        ReDim Preserve sour(sour.GetUpperBound(0) + 1)
                        sour(sour.GetUpperBound(0)) = sour(sour.GetUpperBound(0)) & _
                                                      recsout(sou1).data & _
                                                      ", "
                    Next sou1
                    ' Resetting j discards proc_sour's output, and the event's own records
                    ' overwrite those slots.
                    j = recstart
                Case commonconstandstrucs.gedtags.TNOTE
                    ' sou counts notes here, not sources; the sources are counted by sour's upper
                    ' bound.
                    sou = sou + 1
                    note_t(sou) = recsin(eve).data
            End Select
            eve = eve + 1
        Loop
        ' The text starts with a fixed label and a colon; type, date and place phrases follow only
        ' when they are present.
        tekstout = upfirst(gedouttext(122)) & ":"

        If type <> "" Then
            tekstout = tekstout & "type: " & type & ", "
        End If
        If datatext <> "" Then tekstout = tekstout & varinlitteral(gedouttext(76), datatext)
        If plactext <> "" Then
            tekstout = tekstout & varinlitteral(gedouttext(77), plactext)
        End If
        ' The EVEN is always written at level 1, and its notes and sources as level-2 CONT lines,
        ' in that order.
        recsout(j).level = 1
        recsout(j).tag = commonconstandstrucs.gedtags.TEVEN
        recsout(j).data = tekstout
        j = j + 1
        If sou > 0 Then
            For sou1 = 1 To sou
                recsout(j).level = 2
                recsout(j).tag = commonconstandstrucs.gedtags.TCONT
                recsout(j).data = note_t(sou1)
                j = j + 1
            Next sou1
        End If
        For sou1 = 1 To sour.GetUpperBound(0)
            recsout(j).level = 2
            recsout(j).tag = commonconstandstrucs.gedtags.TCONT
            recsout(j).data = upfirst(gedouttext(72)) & ": " & sour(sou1)
            j = j + 1
        Next sou1
        ' i is left on the last record before the next record at the event's level.
        i = eve - 1
    End Sub
    Private Sub proc_occu(ByRef i As Integer, ByRef j As Integer, _
                          ByRef recsin() As commonconstandstrucs.gedcomrec, _
                          ByRef recsout() As commonconstandstrucs.gedcomrec)
        ' The OCCU record is passed on first. The note built below is an extra record after it,
        ' not a replacement for it.
        Call recnochange(i, j, recsin, recsout)
        Dim tekstout As String
        Dim occu As String
        Dim note, note_t() As String
        Dim datatext, plactext As String
        Dim sour() As String
        Dim occ, sou, sou1, recstart As Integer
        tekstout = ""
        occu = recsin(i).data
        note = ""
        plactext = ""
        ReDim note_t(150)
        datatext = ""
        ReDim sour(0)
        sou = 0
        occ = i + 1
        ' Like proc_even, this scan stops at the next record at the OCCU's own level.
        Do Until occ > recsin.GetUpperBound(0)
            If recsin(occ).level = recsin(i).level Then Exit Do
            Select Case recsin(occ).tag
                Case commonconstandstrucs.gedtags.TDATE
                    datatext = recsin(occ).data
                Case commonconstandstrucs.gedtags.TPLAC
                    plactext = recsin(occ).data
                Case commonconstandstrucs.gedtags.TSOUR
                    recstart = j
                    Call proc_sour(occ, j, recsin, recsout, False)
                    For sou1 = recstart To j - 1
                        ReDim Preserve sour(sour.GetUpperBound(0) + 1)
                        sour(sour.GetUpperBound(0)) = sour(sour.GetUpperBound(0)) & _
                                                      recsout(sou1).data & _
                                                      ", "
                    Next sou1
                    j = recstart
                Case commonconstandstrucs.gedtags.TNOTE
                    sou = sou + 1
                    note_t(sou) = recsin(occ).data
            End Select
            occ = occ + 1
        Loop
        tekstout = ""
        If datatext <> "" Then tekstout = tekstout & "op datum: " & datatext & ", "
        If plactext <> "" Then
            tekstout = tekstout & varinlitteral(gedouttext(77), plactext)
        End If
        ' sour's upper bound counts the lines proc_sour wrote. A source with fields gives a SOUR
        ' line plus a summary NOTE, which is 2 and triggers the note. A bare SOUR gives 1, which
        ' on its own does not.
        If tekstout <> "" Or sou > 0 Or sour.GetUpperBound(0) > 1 Then
            recsout(j).level = 1
            recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
            recsout(j).data = "Aantekening bij het beroep " & occu & ": " & tekstout
            j = j + 1
            If sou > 0 Then
                For sou1 = 1 To sou
                    recsout(j).level = 2
                    recsout(j).tag = commonconstandstrucs.gedtags.TCONT
                    recsout(j).data = note_t(sou1)
                    j = j + 1
                Next sou1
            End If
            For sou1 = 1 To sour.GetUpperBound(0)
                recsout(j).level = 2
                recsout(j).tag = commonconstandstrucs.gedtags.TCONT
                recsout(j).data = "Bron: " & sour(sou1)
                j = j + 1
            Next sou1
            ' i moves only when the note is written. Otherwise i stays on the OCCU record, and its
            ' children are dispatched under the INDI OCCU paths, which write nothing.
            i = occ - 1
        End If
    End Sub
    Private Sub proc_reli(ByRef i As Integer, ByRef j As Integer, _
                          ByRef recsin() As commonconstandstrucs.gedcomrec, _
                          ByRef recsout() As commonconstandstrucs.gedcomrec)
        ' The RELI record is passed on, and the note built below follows it.
        Call recnochange(i, j, recsin, recsout)
        Dim tekstout As String
        Dim reli As String
        Dim note_t() As String
        Dim datatext As String
        Dim sour() As String
        Dim reli1, sou, sou1, recstart As Integer
        tekstout = ""
        reli = recsin(i).data
        datatext = ""
        ReDim note_t(150)
        ReDim sour(0)
        sou = 0
        reli1 = i + 1
        Do Until reli1 > recsin.GetUpperBound(0)
            ' Unlike proc_occu, this scan also stops at any record above the RELI's level.
            If recsin(reli1).level <= recsin(i).level Then Exit Do
            Select Case recsin(reli1).tag
                Case commonconstandstrucs.gedtags.TDATE
                    datatext = recsin(reli1).data
                Case commonconstandstrucs.gedtags.TSOUR
                    recstart = j
                    Call proc_sour(reli1, j, recsin, recsout, False)
                    For sou1 = recstart To j - 1
                        ReDim Preserve sour(sour.GetUpperBound(0) + 1)
                        sour(sour.GetUpperBound(0)) = sour(sour.GetUpperBound(0)) & _
                                                      recsout(sou1).data & _
                                                      ", "
                    Next sou1
                    j = recstart
                Case commonconstandstrucs.gedtags.TNOTE
                    sou = sou + 1
                    note_t(sou) = recsin(reli1).data
            End Select
            reli1 = reli1 + 1
        Loop
        tekstout = ""
        If datatext <> "" Then tekstout = tekstout & " datum: " & datatext & ", "
        ' Same trigger as in proc_occu: a date, at least one note, or more than one source line.
        If tekstout <> "" Or sou > 0 Or sour.GetUpperBound(0) > 1 Then
            recsout(j).level = 1
            recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
            ' The NOTE text is the label with the religion value, followed by the date phrase.
            recsout(j).data = varinlitteral(varinlitteral(upfirst(gedouttext(122)), reli) _
                            , tekstout)
            j = j + 1
            If sou > 0 Then
                For sou1 = 1 To sou
                    recsout(j).level = 2
                    recsout(j).tag = commonconstandstrucs.gedtags.TCONT
                    recsout(j).data = note_t(sou1)
                    j = j + 1
                Next sou1
            End If
            For sou1 = 1 To sour.GetUpperBound(0)
                recsout(j).level = 2
                recsout(j).tag = commonconstandstrucs.gedtags.TCONT
                ' Source lines here get no "Bron: " prefix, unlike those of proc_occu and
                ' proc_indiadop.
                recsout(j).data = sour(sou1)
                j = j + 1
            Next sou1
            ' As in proc_occu, i stays on RELI when nothing is written, and the RELI children then
            ' write nothing.
            i = reli1 - 1
        End If
    End Sub
    ''' <summary>
    ''' Folds an adoption into a level-1 NOTE in the same way proc_even folds an event, with the
    ''' same fixed 150-note buffer and one CONT line per written source line. No ADOP record is
    ''' written.
    ''' </summary>
    Private Sub proc_indiadop(ByRef i As Integer, ByRef j As Integer, _
                            ByRef recsin() As commonconstandstrucs.gedcomrec, _
                            ByRef recsout() As commonconstandstrucs.gedcomrec)
        Dim tekstout As String
        Dim even, type As String
        Dim note, note_t() As String
        Dim datatext, plactext As String
        Dim sour() As String
        Dim eve, sou, sou1, recstart As Integer
        tekstout = ""
        even = ""
        ReDim note_t(150)
        datatext = ""
        plactext = ""
        ReDim sour(0)
        sou = 0
        eve = i + 1
        Do Until eve > recsin.GetUpperBound(0)
            If recsin(eve).level = recsin(i).level Then Exit Do
            Select Case recsin(eve).tag
                Case commonconstandstrucs.gedtags.TTYPE
                    type = recsin(eve).data
                Case commonconstandstrucs.gedtags.TDATE
                    datatext = recsin(eve).data
                Case commonconstandstrucs.gedtags.TPLAC
                    plactext = recsin(eve).data
                Case commonconstandstrucs.gedtags.TSOUR
                    recstart = j
                    Call proc_sour(eve, j, recsin, recsout, False)
                    For sou1 = recstart To j - 1
                        ReDim Preserve sour(sour.GetUpperBound(0) + 1)
                        sour(sour.GetUpperBound(0)) = sour(sour.GetUpperBound(0)) & _
                                                      recsout(sou1).data & _
                                                      ", "
                    Next sou1
                    j = recstart
                Case commonconstandstrucs.gedtags.TNOTE
                    sou = sou + 1
                    note_t(sou) = recsin(eve).data
            End Select
            eve = eve + 1
        Loop
        ' The note starts with a fixed sentence; type, date and place are appended only when they
        ' are present.
        tekstout = "Er is " & _
                  "geadopteerd:"

        If type <> "" Then
            tekstout = tekstout & "type: " & type & ", "
        End If
        If datatext <> "" Then tekstout = tekstout & varinlitteral(gedouttext(76), datatext)
        If plactext <> "" Then
            tekstout = tekstout & varinlitteral(gedouttext(77), plactext)
        End If
        recsout(j).level = 1
        recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
        recsout(j).data = tekstout
        j = j + 1
        If sou > 0 Then
            For sou1 = 1 To sou
                recsout(j).level = 2
                recsout(j).tag = commonconstandstrucs.gedtags.TCONT
                recsout(j).data = note_t(sou1)
                j = j + 1
            Next sou1
        End If
        For sou1 = 1 To sour.GetUpperBound(0)
            recsout(j).level = 2
            recsout(j).tag = commonconstandstrucs.gedtags.TCONT
            recsout(j).data = "Bron: " & sour(sou1)
            j = j + 1
        Next sou1
        ' i is left on the adoption's last child, so its children are not dispatched again.
        i = eve - 1
    End Sub
    ''' <summary>
    ''' Asks which option set to use for this output dialect and fills the option fields to match.
    ''' </summary>
    Public Sub opts_progen_out()
#Region "Declarations "

        Dim getparres As Integer

#End Region
        getparres = getparameter("optset", optsetout, _
                                 "_welke set opties voor het uitvoer dialect moet worden gebruikt", _
                                 optset_options, optsetout, "*##*", "*##*")
        ' Choice 1 sets fixed values, choice 2 reloads them from the ini file, and choice 3 sets
        ' every option to -1, so each one is asked for on first use. Any other result leaves the
        ' options as they were.
        Select Case getparres
            Case 1
                nomarroutprocopt_prg = 2
                chrrelioutprocopt_prg = 2
                fammarloutprocopt_prg = 3
                fammarboutprocopt_prg = 2
                datenoteprocopt_prg = 1
                multimedpathprocopt_prg = 1
                ' The multimedia path options are set only here; getinidata reads the other five
                ' options.
                multimedpathname_prg = "materiaal\"
            Case 2
                getinidata()
            Case 3
                nomarroutprocopt_prg = -1
                chrrelioutprocopt_prg = -1
                fammarloutprocopt_prg = -1
                fammarboutprocopt_prg = -1
                datenoteprocopt_prg = -1
                multimedpathprocopt_prg = -1
                ' The path name is a string, so the -1 marker is stored as the text "-1".
                multimedpathname_prg = CStr(-1)
        End Select
    End Sub
    ''' <summary>
    ''' Chooses MARR, MARB or MARC for a marriage and writes it at level 1, followed by its DATE,
    ''' PLAC, WITN, a NOTE with CONT lines, and then the rendered sources. The choice uses this
    ''' MARR's own TYPE child first and TYPE records anywhere in the family after that.
    ''' </summary>
    Private Sub proc_marr(ByRef i As Integer, ByRef j As Integer, _
                          ByRef recsin() As commonconstandstrucs.gedcomrec, _
                          ByRef recsout() As commonconstandstrucs.gedcomrec)
        Dim indi As Integer
        Dim notrelig As Boolean = False
        Dim relig As Boolean = False
        Dim typeregis As Boolean = False
        Dim typepartners As Boolean = False
        Dim typeinlitteral As Boolean = False
        indi = i - 1
        ' There is no check at index 0. The walk relies on a level-0 FAM record above i, which the
        ' entry check on recsin(1) and the FAM MARR path provide.
        Do Until recsin(indi).level = 0
            indi = indi - 1
        Loop
        indi = indi + 1
        ' First scan, over the whole family up to the next level-0 record. It matches TYPE records
        ' at any level and under any event, so a TYPE under MARL also sets these flags.
        Do Until indi > recsin.GetUpperBound(0)
            If recsin(indi).level = 0 Then Exit Do
            If (Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(indi).tag), 2) & " " & _
                     recsin(indi).data).ToUpper = "TYPE REGISTERED" Then
                typeregis = True
            End If
            If (Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(indi).tag), 2) & " " & _
                 recsin(indi).data).ToUpper = "TYPE RELIGIOUS" Then
                relig = True
            End If
            If (Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(indi).tag), 2) & " " & _
             recsin(indi).data).ToUpper = "TYPE PARTNERS" Then
                ' PARTNERS sets the same flag as REGISTERED.
                typeregis = True
            End If
            If (Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(indi).tag), 2) & " " & _
             recsin(indi).data).ToUpper = "TYPE CIVIL" Then
                typeinlitteral = True
            End If
            If (Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(indi).tag), 2) & " " & _
             recsin(indi).data).ToUpper = "TYPE UNKNOWN" Then
                notrelig = True
            End If
            indi = indi + 1
        Loop
        ' Second scan, over this MARR's own children: it ends at the first record above level 2.
        indi = i + 1
        Dim datanote As String = ""
        Dim plactext As String = ""
        Dim sour() As commonconstandstrucs.gedcomrec
        Dim addtext As String = ""
        Dim labeltext As String = ""
        Dim witn As String = ""
        ReDim sour(0)
        Do Until indi > recsin.GetUpperBound(0)
            If recsin(indi).level < 2 Then Exit Do
            If recsin(indi).level.ToString & " " & _
                     Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(indi).tag), 2) = "2 TYPE" Then
                ' Only the last level-2 TYPE counts; it is upper-cased for the choice below.
                labeltext = recsin(indi).data.ToUpper
            ElseIf (recsin(indi).level.ToString & " " & _
                 Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(indi).tag), 2)) = "2 SOUR" Then
                Dim recstart As Integer
                Dim sou As Integer
                ' The source is rendered by proc_sour at j, and those whole records are saved in
                ' sour. j then goes back, so the sources can be written after the MARR's other
                ' records. proc_sour moves indi to the source's last child.
                recstart = j
                Call proc_sour(indi, j, recsin, recsout, False)
                For sou = recstart To j - 1
                    ReDim Preserve sour(sour.GetUpperBound(0) + 1)
                    sour(sour.GetUpperBound(0)) = recsout(sou)
                Next sou
                j = recstart
            ElseIf (recsin(indi).level.ToString & " " & _
                Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(indi).tag), 2)) = "2 DATE" Then
                ' procdate rewrites this input record's date as dd-MM-yyyy. Any qualifier it
                ' reports becomes a CONT line of the note.
                Call procdate(recsin(indi).data)
                datanote = recsin(indi).data
                If datanotetext <> "" Then addtext = addtext & vbCr & datanotetext
            ElseIf (recsin(indi).level.ToString & " " & _
                Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(indi).tag), 2)) = "2 PLAC" Then
                plactext = recsin(indi).data
            ElseIf recsin(indi).tag = commonconstandstrucs.gedtags.TNOTE Then
                ' A NOTE pointer, with data ending in "@", is copied through as a record, kept
                ' with the sources so it follows the MARR line. Its data is also added to the CONT text.
                If Right(recsin(indi).data, 1) = "@" Then Call recnochange(indi, sour.GetUpperBound(0) + 1, recsin, sour)
                ' Every piece of addtext starts with vbCr; the output loop below relies on that
                ' leading separator.
                addtext = addtext & vbCr & recsin(indi).data
            ElseIf (recsin(indi).level.ToString & " " & _
                Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(indi).tag), 2)) = "2 WITN" Then
                witn = recsin(indi).data
            Else
                ' Any other child, for example a level-3 record under SOUR or an unknown level-2
                ' tag, contributes only its data text to the note.
                addtext = addtext & vbCr & recsin(indi).data
            End If
            indi = indi + 1
        Loop
        ' An explicit 2 TYPE under this MARR wins: CIVIL gives MARR, RELIGIOUS gives MARB, and any
        ' other non-empty value gives MARC. Only an empty or UNKNOWN type falls back to the
        ' family-wide flags, and then to the nomarroutprocopt_prg option (1 MARR, 2 MARR, 3 MARC).
        Select Case labeltext.ToUpper
            Case Is = "", Is = "UNKNOWN"
                ' Family-wide precedence: a registered or partners type gives MARC, otherwise a
                ' religious type gives MARB, otherwise a civil type gives MARR.
                If typeregis = True Then
                    recsout(j).level = 1
                    recsout(j).tag = commonconstandstrucs.gedtags.TMARC
                ElseIf relig = True Then
                    recsout(j).level = 1
                    recsout(j).tag = commonconstandstrucs.gedtags.TMARB
                ElseIf typeinlitteral = True Then
                    recsout(j).level = 1
                    recsout(j).tag = commonconstandstrucs.gedtags.TMARR
                Else
                    ' The option is asked for only while it is still -1; the answer is kept in the
                    ' field for later marriages.
                    If nomarroutprocopt_prg = -1 Then getparameter("nomarroutprocopt_prg", _
                                      nomarroutprocopt_prg, nomarroutprocopt_prg_question, _
                                      nomarroutprocopt_prg_options, 0, "*##*", "*##*")
                    Select Case nomarroutprocopt_prg
                        Case 1
                            recsout(j).level = 1
                            recsout(j).tag = commonconstandstrucs.gedtags.TMARR
                        Case 2
                            recsout(j).level = 1
                            recsout(j).tag = commonconstandstrucs.gedtags.TMARR
                        Case 3
                            recsout(j).level = 1
                            recsout(j).tag = commonconstandstrucs.gedtags.TMARC
                    End Select
                End If
            Case Is = "CIVIL"
                recsout(j).level = 1
                recsout(j).tag = commonconstandstrucs.gedtags.TMARR
            Case Is = "RELIGIOUS"
                recsout(j).level = 1
                recsout(j).tag = commonconstandstrucs.gedtags.TMARB
            Case Else
                recsout(j).level = 1
                recsout(j).tag = commonconstandstrucs.gedtags.TMARC
        End Select

        j = j + 1
        ' The output order is DATE, PLAC, WITN, NOTE with CONT lines, then the sources. Each of
        ' the first four is written only when it has data.
        If datanote <> "" Then
            recsout(j).level = 2
            recsout(j).tag = commonconstandstrucs.gedtags.TDATE
            recsout(j).data = datanote

            j = j + 1
        End If
        If plactext <> "" Then
            recsout(j).level = 2
            recsout(j).tag = commonconstandstrucs.gedtags.TPLAC
            recsout(j).data = plactext
            j = j + 1
        End If

        If witn <> "" Then
            recsout(j).level = 2
            recsout(j).tag = commonconstandstrucs.gedtags.TWITN
            recsout(j).data = witn
            j = j + 1
        End If
        If addtext <> "" Then
            recsout(j).level = 2
            recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
            recsout(j).data = ""
            j = j + 1
            ' Each pass drops the leading vbCr and writes the text up to the next vbCr as a CONT.
            ' vbCr & "a" & vbCr & "b" gives an empty NOTE, then CONT "a", then CONT "b".
            Do Until Len(addtext) <= 0
                recsout(j).level = 2
                recsout(j).tag = commonconstandstrucs.gedtags.TCONT
                addtext = Mid(addtext, 2)
                If InStr(addtext, vbCr) > 0 Then
                    recsout(j).level = 2
                    recsout(j).tag = commonconstandstrucs.gedtags.TCONT
                    recsout(j).data = Left(addtext, InStr(addtext, vbCr) - 1)
                    j = j + 1
                    ' The rest keeps its leading vbCr, so the next pass can strip it again.
                    addtext = Mid(addtext, InStr(addtext, vbCr))
                Else
                    recsout(j).data = addtext
                    addtext = ""
                    j = j + 1
                End If
            Loop
        End If
        ' Saved records keep the levels proc_sour or recnochange gave them, and they are written
        ' in the order they were met.
        If sour.GetUpperBound(0) > 0 Then
            Dim sou As Integer
            For sou = 1 To sour.GetUpperBound(0)
                recsout(j) = sour(sou)
                j = j + 1
            Next sou
        End If
        ' indi stopped at the first record above level 2, so i ends on the MARR's last child.
        i = indi - 1
    End Sub

    ''' <summary>
    ''' Writes a MARL or, with ismarb, a MARB event according to one of four option values. Before
    ''' that it scans the whole family for MARB and MARL records and TYPE values, which choose the
    ''' wording used in notes and summaries.
    ''' </summary>
    Private Sub proc_fammarl_prg(ByRef i As Integer, ByRef j As Integer, _
                         ByRef recsin() As commonconstandstrucs.gedcomrec, _
                         ByRef recsout() As commonconstandstrucs.gedcomrec, _
                         ByRef ismarb As Boolean)
        Dim marlandmarbroottxt, marltext As String
        Dim marldefaulttxt As String
        Dim runninglev0numb As Boolean
        Dim indi, indistart As Integer
        Dim rvromareleligious, rvromareligious, rvromareginiregis, rvromareginiparts As Boolean
        Dim rvromareginicivarinlitteral As Boolean
        Dim keineangabeblank As Boolean = False

        rvromareleligious = False
        rvromareginiparts = False
        rvromareginiregis = False
        rvromareginicivarinlitteral = False
        rvromareligious = False
        runninglev0numb = False
        indistart = i
        indi = i - 1
        ' As in proc_marr, the walk back relies on a level-0 record above i.
        Do Until recsin(indi).level = 0
            indi = indi - 1
        Loop
        indi = indi + 1
        Do Until indi > recsin.GetUpperBound(0)
            If recsin(indi).level = 0 Then Exit Do
            ' rvromareligious records that the family has a MARB record, and runninglev0numb that
            ' it has a MARL record.
            If recsin(indi).tag = commonconstandstrucs.gedtags.TMARB Then rvromareligious = True
            If recsin(indi).tag = commonconstandstrucs.gedtags.TMARL Then runninglev0numb = True
            If (Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(indi).tag), 2) & " " & _
                     recsin(indi).data).ToUpper = "TYPE REGISTERED" Then
                rvromareginiregis = True
            End If
            If (Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(indi).tag), 2) & " " & _
                 recsin(indi).data).ToUpper = "TYPE RELIGIOUS" Then
                rvromareleligious = True
            End If
            If (Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(indi).tag), 2) & " " & _
             recsin(indi).data).ToUpper = "TYPE PARTNERS" Then
                rvromareginiregis = True
            End If
            If (Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(indi).tag), 2) & " " & _
             recsin(indi).data).ToUpper = "TYPE CIVIL" Then
                rvromareginicivarinlitteral = True
            End If
            If (Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(indi).tag), 2) & " " & _
             recsin(indi).data).ToUpper = "TYPE UNKNOWN" Then
                keineangabeblank = True
            End If
            indi = indi + 1
        Loop
        If rvromareginiregis = False And rvromareginiparts = False And rvromareleligious = False And rvromareginicivarinlitteral = False Then keineangabeblank = True
        ' Each branch gives a pair of texts, and the first differs from the second only when the
        ' family has both MARL and MARB. For a family with MARB, MARL and "TYPE RELIGIOUS" the
        ' pair is gedouttext(60) and (61); without the MARB both are gedouttext(61).
        If rvromareleligious Or rvromareginicivarinlitteral Then
            If runninglev0numb And rvromareligious Then
                marlandmarbroottxt = gedouttext(60)
                marltext = gedouttext(61)
            Else
                marlandmarbroottxt = gedouttext(61)
                marltext = gedouttext(61)
            End If
        ElseIf rvromareginiregis Then
            If runninglev0numb And rvromareligious Then
                marlandmarbroottxt = gedouttext(62)
                marltext = gedouttext(63)
            Else
                marlandmarbroottxt = gedouttext(63)
                marltext = gedouttext(63)
            End If
        ElseIf rvromareginiparts Then
            If runninglev0numb And rvromareligious Then
                marlandmarbroottxt = gedouttext(62)
                marltext = gedouttext(64)
            Else
                marlandmarbroottxt = gedouttext(64)
                marltext = gedouttext(64)
            End If
        Else
            If runninglev0numb And rvromareligious Then
                marlandmarbroottxt = gedouttext(60)
                marltext = gedouttext(61)
            Else
                marlandmarbroottxt = gedouttext(61)
                marltext = gedouttext(61)
            End If
        End If
        Dim datetext, addtext, plactext, sourtext, summarytext, typetext, extratext As String
        Dim optvalue As Integer
        ' ismarb selects the MARB option and the first text of the pair; otherwise the MARL option
        ' and the second text are used. Either option is asked for once while it is -1.
        If ismarb Then
            If fammarboutprocopt_prg = -1 Then getparameter("fammarboutprocopt_prg", _
                                    fammarboutprocopt_prg, fammarboutprocopt_prg_question, _
                                    fammarboutprocopt_prg_options, 0, "*##*", "*##*")
            optvalue = fammarboutprocopt_prg
            marldefaulttxt = marlandmarbroottxt
        Else
            If fammarloutprocopt_prg = -1 Then getparameter("fammarloutprocopt_prg", _
                                    fammarloutprocopt_prg, fammarloutprocopt_prg_question, _
                                    fammarloutprocopt_prg_options, 0, "*##*", "*##*")
            optvalue = fammarloutprocopt_prg
            marldefaulttxt = marltext
        End If
        indi = i + 1
        addtext = ""
        typetext = ""
        plactext = ""
        sourtext = Nothing
        datetext = ""
        extratext = ""
        ' Collects this event's own children at level 2 and below, stopping at the first record
        ' above level 2.
        Do Until indi > recsin.GetUpperBound(0)
            If recsin(indi).level < 2 Then Exit Do
            If recsin(indi).level.ToString & " " & _
                Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(indi).tag), 2) = "2 TYPE" Then
                Select Case recsin(indi).data.ToUpper
                    Case "CIVIL"
                        typetext = gedouttext(65)
                    Case Is = "RELIGIOUS"
                        typetext = gedouttext(66)
                    Case Else
                        typetext = recsin(indi).data
                End Select
            ElseIf recsin(indi).level.ToString & " " & _
                Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(indi).tag), 2) = "2 SOUR" Then
                ' Only the last SOUR's data is kept, as plain text; the source is not expanded or
                ' rendered here.
                sourtext = recsin(indi).data
            ElseIf recsin(indi).level.ToString & " " & _
                Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(indi).tag), 2) = "2 DATE" Then
                ' As in proc_marr, the date in recsin is rewritten, and any qualifier is added to
                ' addtext.
                Call procdate(recsin(indi).data)
                datetext = recsin(indi).data
                If datanotetext <> "" Then addtext = addtext & vbCr & datanotetext
            ElseIf recsin(indi).level.ToString & " " & _
                Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(indi).tag), 2) = "2 PLAC" Then
                plactext = recsin(indi).data
            ElseIf recsin(indi).level.ToString & " " & _
                Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(indi).tag), 2) = "2 WITN" Then
                plactext = recsin(indi).data
            Else
                ' Other children add only their data to addtext, each piece starting with vbCr.
                addtext = addtext & vbCr & recsin(indi).data
            End If
            indi = indi + 1
        Loop
        ' A missing date is replaced by a fixed text, so the summary always has a date phrase.
        If datetext = "" Then datetext = gedouttext(67)
        ' summarytext starts as Nothing, and joining Nothing with a string gives that string, so
        ' the summary begins with the date phrase.
        summarytext = summarytext & varinlitteral(gedouttext(68), datetext)
        If plactext <> "" Then summarytext = summarytext & varinlitteral(gedouttext(69), plactext)
        summarytext = summarytext & varinlitteral(gedouttext(70), marldefaulttxt)
        If typetext <> "" Then summarytext = summarytext & varinlitteral(gedouttext(71), typetext)
        summarytext = summarytext & "."
        If sourtext <> "" Then
            summarytext = summarytext & " " & upfirst(gedouttext(72)) & ": " & sourtext & "."
        End If
        If extratext <> "" Then
            summarytext = summarytext & " " & upfirst(gedouttext(10)) & ": " & extratext & "."
        End If
        ' 1 writes the event tag and converts its children one by one. 2 writes a summary NOTE
        ' plus one NOTE per addtext piece. 3 uses the summary when a TYPE child exists or the
        ' family has no type flags, and otherwise behaves like 1. 4 skips the event and its
        ' children. Other values write nothing.
        Select Case optvalue
            Case 1
                recsout(j).level = 1
                recsout(j).tag = commonconstandstrucs.gedtags.TMARL
                j = j + 1
                ' i walks the children directly; each NOTE gets the chosen text in parentheses,
                ' each TYPE becomes a NOTE phrase, and everything else is passed on through
                ' recnochange.
                i = i + 1
                Do Until i > recsin.GetUpperBound(0)
                    If recsin(i).level < 2 Then Exit Do
                    If recsin(i).tag = commonconstandstrucs.gedtags.TNOTE Then
                        recsout(j).level = 2
                        recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
                        recsout(j).data = "(" & marldefaulttxt & ") " & recsin(i).data
                        j = j + 1
                    ElseIf recsin(i).tag = commonconstandstrucs.gedtags.TMARB Then
                        recsout(j).level = 1
                        recsout(j).tag = commonconstandstrucs.gedtags.TMARL
                        j = j + 1
                    ElseIf recsin(i).level.ToString & " " & _
                Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(i).tag), 2) = "2 TYPE" Then
                        recsout(j).level = 2
                        recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
                        Select Case recsin(i).data.ToUpper
                            Case "CIVIL"
                                recsout(j).data = upfirst(varinlitteral(gedouttext(80), gedouttext(65)))
                            Case Is = "RELIGIOUS"
                                recsout(j).data = upfirst(varinlitteral(gedouttext(80), gedouttext(66)))
                            Case Else
                                recsout(j).data = upfirst(varinlitteral(gedouttext(80), recsin(i).data))
                        End Select
                        j = j + 1
                    Else
                        Call recnochange(i, j, recsin, recsout)
                    End If

                    i = i + 1
                Loop
                ' The step back puts i on the last child; the block after the Select sets i again
                ' in any case.
                i = i - 1
            Case 2
                recsout(j).level = 1
                recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
                recsout(j).data = summarytext
                j = j + 1
                ' Same vbCr splitting as in proc_marr, but each piece becomes its own level-1 NOTE
                ' with the text prefix, not a CONT line.
                Do Until Len(addtext) <= 0
                    addtext = Mid(addtext, 2)
                    If InStr(addtext, vbCr) > 0 Then
                        recsout(j).level = 1
                        recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
                        recsout(j).data = "(" & marldefaulttxt & ") " & _
                                       Left(addtext, InStr(addtext, vbCr) - 1)
                        j = j + 1
                        addtext = Mid(addtext, InStr(addtext, vbCr))
                    Else
                        recsout(j).level = 1
                        recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
                        recsout(j).data = "(" & marldefaulttxt & ") " & _
                                       addtext
                        j = j + 1
                        addtext = ""
                    End If
                Loop
                i = indi - 1
            Case 3
                ' The summary form is used when this event has its own TYPE, or when no
                ' family-wide type flag is set.
                If typetext <> "" Or _
                    (rvromareginicivarinlitteral = False And _
                    rvromareleligious = False And _
                    rvromareginiregis = False And rvromareginiparts = False) Then
                    recsout(j).level = 1
                    recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
                    recsout(j).data = summarytext
                    j = j + 1
                    Do Until Len(addtext) <= 0
                        addtext = Mid(addtext, 2)
                        If InStr(addtext, vbCr) > 0 Then
                            recsout(j).level = 1
                            recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
                            recsout(j).data = "(" & marldefaulttxt & ") " & _
                                           Left(addtext, InStr(addtext, vbCr) - 1)
                            j = j + 1
                            addtext = Mid(addtext, InStr(addtext, vbCr))
                        Else
                            recsout(j).level = 1
                            recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
                            recsout(j).data = "(" & marldefaulttxt & ") " & _
                                           addtext
                            j = j + 1
                            addtext = ""
                        End If
                    Loop
                    i = indi - 1
                Else
                    recsout(j).level = 1
                    recsout(j).tag = commonconstandstrucs.gedtags.TMARL
                    j = j + 1
                    i = i + 1
                    Do Until i > recsin.GetUpperBound(0)
                        If recsin(i).level < 2 Then Exit Do
                        If recsin(i).tag = commonconstandstrucs.gedtags.TNOTE Then
                            ' Here the NOTE child is copied whole, so it keeps its own level;
                            ' option 1 writes it at level 2.
                            recsout(j) = recsin(i)
                            recsout(j).data = "(" & marldefaulttxt & ") " & recsin(i).data
                            j = j + 1
                        ElseIf recsin(i).tag = commonconstandstrucs.gedtags.TMARB Then
                            recsout(j).level = 1
                            recsout(j).tag = commonconstandstrucs.gedtags.TMARL
                            j = j + 1
                        ElseIf recsin(i).level.ToString & " " & _
        Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), recsin(i).tag), 2) = "2 TYPE" Then
                            recsout(j).level = 2
                            recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
                            Select Case recsin(i).data.ToUpper
                                Case "CIVIL"
                                    recsout(j).data = upfirst(varinlitteral(gedouttext(80), gedouttext(65)))
                                Case Is = "RELIGIOUS"
                                    recsout(j).data = upfirst(varinlitteral(gedouttext(80), gedouttext(66)))
                                Case Else
                                    recsout(j).data = upfirst(varinlitteral(gedouttext(80), recsin(i).data))
                            End Select
                            j = j + 1
                        Else
                            Call recnochange(i, j, recsin, recsout)
                        End If
                        i = i + 1
                    Loop
                    i = i - 1
                End If
            Case 4
                ' Option 4 writes nothing and only moves i past the children.
                i = i + 1
                Do Until i > recsin.GetUpperBound(0) Or _
                 recsin(i).level < 2
                    i = i + 1
                Loop
                i = i - 1
        End Select

        ' Every option ends here. i goes back to the MARL or MARB record and is moved to its last
        ' descendant, so the caller always resumes after the whole event, whatever the branch did
        ' with i.
        i = indistart
        indistart = indistart + 1
        Do Until indistart > recsin.GetUpperBound(0)
            If recsin(indistart).level <= recsin(i).level Then Exit Do
            indistart = indistart + 1
        Loop
        i = indistart - 1
    End Sub
    Private Sub proc_fammarb_prg(ByRef i As Integer, ByRef j As Integer, _
                         ByRef recsin() As commonconstandstrucs.gedcomrec, _
                         ByRef recsout() As commonconstandstrucs.gedcomrec)
        ' The True argument selects the MARB option and wording inside proc_fammarl_prg.
        Call proc_fammarl_prg(i, j, recsin, recsout, True)
    End Sub

    Private Sub proc_bapm(ByRef i As Integer, ByRef j As Integer, _
                     ByRef recsin() As commonconstandstrucs.gedcomrec, _
                     ByRef recsout() As commonconstandstrucs.gedcomrec)
        ' The BAPM's own data is not carried over, and the CHR record gets no data here.
        recsout(j).level = 1
        recsout(j).tag = commonconstandstrucs.gedtags.TCHR
        j = j + 1
    End Sub
    ''' <summary>
    ''' Writes a SOUR record at the input level, or a NOTE when levindi is True. Below it come an
    ''' optional _URL record, one CONT per note or date qualifier, and one summary NOTE built
    ''' from the collected fields. On return i is on the last child of the source.
    ''' </summary>
    Private Sub proc_sour(ByRef i As Integer, ByRef j As Integer, _
                       ByRef recsin() As commonconstandstrucs.gedcomrec, _
                       ByRef recsout() As commonconstandstrucs.gedcomrec, _
                       ByVal levindi As Boolean)
        Dim note, recnos, notengr As Integer
        Dim chartext, authortext, pubtext As String
        Dim callnotext, aggrtext, cautext, pagetext, photntext As String
        Dim textntext, titletext, repotext, reftext, kindtext As String
        Dim notes() As String
        Dim notetext As String
        Dim plactext, textidtext, medtext, htmltext, gedntext As String
        Dim datentext As String
        ' Data ending in "@" is treated as a pointer, and its source records are inserted after i
        ' with rebased levels, as in proc_indiobje.
        If Right(recsin(i).data, 1) = "@" Then
            Dim idrefs As String
            Dim multimedrecs() As commonconstandstrucs.gedcomrec
            Dim k As Integer
            idrefs = Mid(recsin(i).data, recsin(i).data.LastIndexOf("@") + 1) & " SOUR"
            If Len(idrefs) > 7 Then
                With gsets.dc(dsn)
                    Dim recnum As Integer = .decoderefsnum(idrefs, False)
                    multimedrecs = .refsrecs(recnum, False, "")
                    recsin(i).data = ""

                    For k = 2 To multimedrecs.GetUpperBound(0)
                        Call insertgedcomrec(recsin, i + k - 1, -1, 1)
                        recsin(i + k - 1) = multimedrecs(k)
                        recsin(i + k - 1).level = CByte(multimedrecs(k).level + recsin(i).level)
                    Next k
                End With
            End If
        End If

        chartext = ""
        datentext = ""
        authortext = ""
        pubtext = ""
        callnotext = ""
        aggrtext = ""
        cautext = ""
        pagetext = ""
        photntext = ""
        textntext = ""
        ' An expanded source has its text on the SOUR line itself.
        titletext = recsin(i).data
        repotext = ""
        reftext = ""
        medtext = Nothing
        htmltext = Nothing
        gedntext = ""
        ReDim notes(150)
        note = 0
        plactext = ""
        textidtext = ""
        kindtext = ""
        notetext = ""
        ' The children are scanned up to the first record at the source's level or above; later
        ' values replace earlier ones for fields that hold a single value.
        recnos = i + 1
        Do Until recnos > recsin.GetUpperBound(0)
            If recsin(recnos).level <= recsin(i).level Then Exit Do
            Select Case recsin(recnos).tag
                Case commonconstandstrucs.gedtags.T_URL
                    htmltext = recsin(recnos).data
                Case commonconstandstrucs.gedtags.TDATE
                    ' procdate formats the date. A qualifier note is stored with the notes, so it
                    ' comes out as a CONT line before the summary.
                    Call procdate(recsin(recnos).data)
                    datentext = recsin(recnos).data
                    If datanotetext <> "" Then
                        note = note + 1
                        notes(note) = datanotetext
                    End If
                Case commonconstandstrucs.gedtags.TAUTH
                    authortext = recsin(recnos).data
                Case commonconstandstrucs.gedtags.TTEXT
                    textntext = recsin(recnos).data
                ' PAGE and EVEN children both fill the page phrase, and TITL or SOUR children
                ' replace the title taken from the SOUR line.
                Case commonconstandstrucs.gedtags.TEVEN, commonconstandstrucs.gedtags.TPAGE
                    pagetext = recsin(recnos).data
                Case commonconstandstrucs.gedtags.TOBJE
                    photntext = recsin(recnos).data
                Case commonconstandstrucs.gedtags.TAGNC
                    aggrtext = recsin(recnos).data
                Case commonconstandstrucs.gedtags.TTITL, commonconstandstrucs.gedtags.TSOUR
                    titletext = recsin(recnos).data
                Case commonconstandstrucs.gedtags.TNOTE
                    note = note + 1
                    notes(note) = recsin(recnos).data
                Case commonconstandstrucs.gedtags.TPUBL
                    pubtext = recsin(recnos).data
                Case commonconstandstrucs.gedtags.TPLAC
                    plactext = recsin(recnos).data
                Case commonconstandstrucs.gedtags.T_MEDI
                    medtext = recsin(recnos).data
                Case commonconstandstrucs.gedtags.TREPO
                    repotext = recsin(recnos).data
                Case commonconstandstrucs.gedtags.TKIND
                    kindtext = recsin(recnos).data
                Case commonconstandstrucs.gedtags.TREFN
                    reftext = recsin(recnos).data
                Case commonconstandstrucs.gedtags.TABBR
                    callnotext = recsin(recnos).data
            End Select

            recnos = recnos + 1
        Loop
        ' The SOUR or NOTE record carries no data itself; the title and the other fields appear
        ' only in the summary NOTE below it.
        recsout(j).level = recsin(i).level
        recsout(j).tag = commonconstandstrucs.gedtags.TSOUR
        If levindi = True Then recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
        j = j + 1
        If Not htmltext Is Nothing Then
            recsout(j).level = recsin(i).level + CByte(1)
            recsout(j).tag = commonconstandstrucs.gedtags.T_URL
            recsout(j).data = htmltext
            If levindi = True Then recsout(j).tag = commonconstandstrucs.gedtags.TCONT
            j = j + 1
        End If
        If note > 0 Then
            For notengr = 1 To note
                recsout(j).level = recsin(i).level + CByte(1)
                recsout(j).tag = commonconstandstrucs.gedtags.TCONT
                recsout(j).data = notes(notengr)
                j = j + 1
            Next notengr
        End If
        ' The summary starts with a fixed label; each field that is present adds a phrase, in the
        ' fixed order title, kind, place, date, author, publication, repository, agency, page,
        ' object, text.
        chartext = gedouttext(73)
        If titletext <> "" Then chartext = chartext & varinlitteral(gedouttext(81), titletext)
        If kindtext <> "" Then chartext = chartext & varinlitteral(gedouttext(74), kindtext)
        If plactext <> "" Then chartext = chartext & varinlitteral(gedouttext(75), plactext)
        If datentext <> "" Then chartext = chartext & varinlitteral(gedouttext(76), datentext)
        If authortext <> "" Then chartext = chartext & varinlitteral(gedouttext(77), authortext)
        If cautext <> "" Then chartext = chartext & varinlitteral(gedouttext(78), cautext)
        If pubtext <> "" Then chartext = chartext & varinlitteral(gedouttext(120), pubtext)
        If repotext <> "" Then chartext = chartext & varinlitteral(gedouttext(121), repotext)
        If aggrtext <> "" Then chartext = chartext & varinlitteral(gedouttext(79), aggrtext)
        If pagetext <> "" Then chartext = chartext & varinlitteral(gedouttext(80), pagetext)
        If photntext <> "" Then chartext = chartext & varinlitteral(gedouttext(83), photntext)
        If textntext <> "" Then chartext = chartext & varinlitteral(gedouttext(82), textntext)
        ' Nothing is written when no phrase was added, that is when the text is still the bare
        ' label.
        If chartext <> gedouttext(73) Then
            ' The Mid statement overwrites the last two characters of the text with ". " to close
            ' the sentence.
            Mid(chartext, Len(chartext) - 1, 2) = ". "
            recsout(j).level = recsin(i).level + CByte(1)
            recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
            recsout(j).data = chartext
            j = j + 1
        End If
        ' i ends on the last child of the source. Callers that render a source inside another
        ' record depend on this to skip the source's children.
        i = recnos - 1
    End Sub

    Private Sub proc_indiresi(ByRef i As Integer, ByRef j As Integer, _
                          ByRef recsin() As commonconstandstrucs.gedcomrec, _
                          ByRef recsout() As commonconstandstrucs.gedcomrec)
        ' Rebuilds a residence as a level-1 RESI with fixed level-2 and level-3 tags below it. Its
        ' sources are rendered through proc_sour and kept as "Bron: " NOTE lines, and date
        ' qualifiers become NOTE lines.
        Dim note, cont_t() As String
        Dim datent As String
        Dim plactext, sitetext, citytext As String
        Dim postext, zipntext As String
        Dim reptext, addrtext As String
        Dim roletext As String
        Dim sou() As String
        Dim k As Integer
        Dim typent As String
        Dim resirecs() As commonconstandstrucs.gedcomrec
        Dim recnu As Integer
        Dim idre As String
        Dim sou_temp As String
        Dim sou_nos, eve, indistart, per, recstart As Integer
        ' Data with two different "@" positions, such as "@R2@", is treated as a pointer. The key
        ' runs from the first "@" and gets " RESI" appended.
        If InStr(recsin(i).data, "@") And recsin(i).data.LastIndexOf("@") > recsin(i).data.IndexOf("@") Then
            idre = Mid(recsin(i).data, InStr(recsin(i).data, "@")) & " RESI"
            With gsets.dc(dsn)
                recnu = .decoderefsnum(idre, False)
                resirecs = .refsrecs(recnu, True, dialect_out)
                recsin(i).data = ""
                ' As with objects and sources, elements from index 2 are inserted after i with
                ' levels shifted by the RESI's level.
                For k = 2 To resirecs.GetUpperBound(0)
                    Call insertgedcomrec(recsin, i + k - 1, -1, 1)
                    recsin(i + k - 1) = resirecs(k)
                    recsin(i + k - 1).level = CByte(resirecs(k).level + recsin(i).level)
                Next k
            End With
        End If
        note = ""
        sitetext = ""
        datent = ""
        zipntext = ""
        addrtext = ""
        citytext = ""
        plactext = ""
        typent = ""
        roletext = ""
        ReDim sou(0)
        eve = 0
        ' Date qualifier notes go into a fixed buffer with indices 1 to 250.
        ReDim cont_t(250)
        postext = ""
        reptext = ""
        sou_temp = ""
        indistart = i + 1
        ' The scan covers the children up to the first record at the RESI's level or above; a
        ' later child replaces an earlier one for the same field.
        Do Until indistart > recsin.GetUpperBound(0)
            If recsin(indistart).level <= recsin(i).level Then Exit Do
            Select Case recsin(indistart).tag
                Case commonconstandstrucs.gedtags.TNOTE
                    reptext = recsin(indistart).data
                Case commonconstandstrucs.gedtags.TROLE
                    postext = recsin(indistart).data
                Case commonconstandstrucs.gedtags.TRELA
                    zipntext = recsin(indistart).data
                Case commonconstandstrucs.gedtags.TSOUR
                    ' Sources are rendered at j only to read their text; j goes back afterwards,
                    ' so those slots are reused.
                    recstart = j
                    Call proc_sour(indistart, j, recsin, recsout, False)
                    For sou_nos = recstart To j - 1
                        ReDim Preserve sou(sou.GetUpperBound(0) + 1)
                        sou(sou.GetUpperBound(0)) = sou(sou.GetUpperBound(0)) & _
                                               recsout(sou_nos).data & _
                                               ", "
                    Next sou_nos
                    j = recstart
                Case commonconstandstrucs.gedtags.TDATE
                    Call procdate(recsin(indistart).data)
                    datent = recsin(indistart).data
                    If datanotetext <> "" Then
                        eve = eve + 1
                        cont_t(eve) = datanotetext
                    End If
                Case commonconstandstrucs.gedtags.TPLAC
                    plactext = recsin(indistart).data
                Case commonconstandstrucs.gedtags.TCITY
                    citytext = recsin(indistart).data
                Case commonconstandstrucs.gedtags.TADDR
                    addrtext = recsin(indistart).data
                Case commonconstandstrucs.gedtags.TPOST
                    roletext = recsin(indistart).data
                Case commonconstandstrucs.gedtags.TCTRY
                    roletext = recsin(indistart).data
                Case commonconstandstrucs.gedtags.T_TYPE
                    typent = recsin(indistart).data
            End Select
            indistart = indistart + 1
        Loop
        recsout(j).level = 1
        recsout(j).tag = commonconstandstrucs.gedtags.TRESI
        j = j + 1

        ' The level-2 RELA record is written when any collected field is non-empty, and the
        ' level-3 records below it depend on their own fields.
        If sitetext <> "" Or roletext <> "" Or postext <> "" Or _
                            plactext <> "" Or _
                            citytext <> "" Or addrtext <> "" Or _
                            datent <> "" Or zipntext <> "" Or _
                            reptext <> "" Then
            recsout(j).level = 2
            recsout(j).tag = commonconstandstrucs.gedtags.TRELA
            recsout(j).data = sitetext
            j = j + 1
        End If
        If roletext <> "" Then
            recsout(j).level = 3
            recsout(j).tag = commonconstandstrucs.gedtags.T_RELA
            recsout(j).data = roletext
            j = j + 1
        End If
        If postext <> "" Then
            recsout(j).level = 3
            recsout(j).tag = commonconstandstrucs.gedtags.TNODE
            recsout(j).data = postext
            j = j + 1
        ElseIf reptext <> "" Then
            recsout(j).level = 3
            recsout(j).tag = commonconstandstrucs.gedtags.TNODE
            recsout(j).data = reptext
            j = j + 1
        End If
        If zipntext <> "" Then
            recsout(j).level = 3
            recsout(j).tag = commonconstandstrucs.gedtags.TSNOT
            recsout(j).data = zipntext
            j = j + 1
        End If
        If datent <> "" Then
            recsout(j).level = 2
            recsout(j).tag = commonconstandstrucs.gedtags.TDATE
            recsout(j).data = datent
            j = j + 1
        End If
        If eve > 0 Then
            For per = 1 To eve
                recsout(j).level = 2
                recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
                recsout(j).data = cont_t(per)
                j = j + 1
            Next per
        End If
        If sitetext <> "" Then
            recsout(j).level = 2
            recsout(j).tag = commonconstandstrucs.gedtags.TREPL
            recsout(j).data = sitetext
            j = j + 1
        End If
        For sou_nos = 1 To sou.GetUpperBound(0)
            recsout(j).level = 2
            recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
            recsout(j).data = "Bron: " & sou(sou_nos)
            j = j + 1
        Next sou_nos
        ' i ends on the RESI's last child, so the main loop skips all of them.
        i = indistart - 1
    End Sub
    ''' <summary>
    ''' Rewrites a date string in place as dd-MM-yyyy through calcdate. When the original text
    ''' contains a qualifier keyword, it sets datanotetext to the matching label followed by the
    ''' formatted date, for example "ABT 1850" gives gedouttext(131) plus the date. The keyword test
    ''' is a case-sensitive substring search, and the first match in the listed order wins.
    ''' </summary>
    Private Sub procdate(ByRef record As String)
        Dim newrecord As Date
        datanotetext = ""
        newrecord = calcdate(record)
        If InStr(record, "FROM") > 0 Then
            datanotetext = upfirst(gedouttext(129))
        ElseIf InStr(record, "EST") > 0 Then
            datanotetext = upfirst(gedouttext(130))
        ElseIf InStr(record, "ABT") > 0 Then
            datanotetext = upfirst(gedouttext(131))
        ElseIf InStr(record, "FROM") > 0 Then
            datanotetext = upfirst(gedouttext(132))
        ElseIf InStr(record, "AFT") > 0 Then
            datanotetext = upfirst(gedouttext(133))
        ElseIf InStr(record, "BEF") > 0 Then
            datanotetext = upfirst(gedouttext(134))
        ElseIf InStr(record, "CAL") > 0 Then
            datanotetext = upfirst(gedouttext(135))
        End If
        newrecord = calcdate(record)
        If datanotetext <> "" Then datanotetext = datanotetext & Format(newrecord, "dd-MM-yyyy")
        ' The qualifier word itself is not kept in the rewritten date, so callers keep it only by
        ' reading datanotetext.
        record = Format(newrecord, "dd-MM-yyyy")
    End Sub
    Private Sub proc_date(ByRef i As Integer, ByRef j As Integer, _
                    ByRef recsin() As commonconstandstrucs.gedcomrec, _
                    ByRef recsout() As commonconstandstrucs.gedcomrec)
        ' The record is copied first, and procdate works on the copy in recsout, so the input
        ' record keeps its original date text.
        recsout(j) = recsin(i)
        j = j + 1
        Call procdate(recsout(j - 1).data)
        If datenoteprocopt_prg = -1 Then getparameter("datenoteprocopt_prg", _
                        datenoteprocopt_prg, datenoteprocopt_prg_question, _
                        datenoteprocopt_prg_options, 0, "*##*", "*##*")
        ' The qualifier NOTE is written at the date's own level, and only when datenoteprocopt_prg
        ' is 1.
        If datanotetext <> "" And datenoteprocopt_prg = 1 Then
            recsout(j).level = recsout(j - 1).level
            recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
            recsout(j).data = datanotetext
            j = j + 1
        End If
    End Sub
    Private Sub proc_divplac(ByRef i As Integer, ByRef j As Integer, _
                          ByRef recsin() As commonconstandstrucs.gedcomrec, _
                          ByRef recsout() As commonconstandstrucs.gedcomrec)
        ' The place becomes a level-2 NOTE phrase.
        recsout(j).level = 2
        recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
        recsout(j).data = upfirst(varinlitteral(gedouttext(86), recsin(i).data))
        j = j + 1
    End Sub
    Private Sub proc_divcaus(ByRef i As Integer, ByRef j As Integer, _
                          ByRef recsin() As commonconstandstrucs.gedcomrec, _
                          ByRef recsout() As commonconstandstrucs.gedcomrec)
        ' The cause becomes a level-2 NOTE phrase.
        recsout(j).level = 2
        recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
        recsout(j).data = upfirst(varinlitteral(gedouttext(136), recsin(i).data))
        j = j + 1
    End Sub
    Private Sub proc_deatcaus(ByRef i As Integer, ByRef j As Integer, _
                          ByRef recsin() As commonconstandstrucs.gedcomrec, _
                          ByRef recsout() As commonconstandstrucs.gedcomrec)
        recsout(j).level = 2
        recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
        recsout(j).data = upfirst(varinlitteral(gedouttext(137), recsin(i).data))
        j = j + 1
    End Sub
    Private Sub proc_deattype(ByRef i As Integer, ByRef j As Integer, _
                        ByRef recsin() As commonconstandstrucs.gedcomrec, _
                        ByRef recsout() As commonconstandstrucs.gedcomrec)
        recsout(j).level = 2
        recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
        recsout(j).data = upfirst(varinlitteral(gedouttext(138), recsin(i).data))
        j = j + 1
    End Sub
    Private Sub proc_birttype(ByRef i As Integer, ByRef j As Integer, _
                  ByRef recsin() As commonconstandstrucs.gedcomrec, _
                  ByRef recsout() As commonconstandstrucs.gedcomrec)
        recsout(j).level = 2
        recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
        ' Only the upper-cased value "STILLBORN" gets a text, a fixed phrase after ": ".
        If recsin(i).data.ToUpper = "STILLBORN" Then recsout(j).data = ": " & gedouttext(139)
        j = j + 1
    End Sub
    ''' <summary>
    ''' Reads five conversion options from the ini file. A missing key gives the default, and a
    ''' present value goes through Val and CInt, so non-numeric text becomes 0. The defaults match
    ''' the values that option set 1 assigns in opts_progen_out.
    ''' </summary>
    Private Sub getinidata()
#Region "Declarations "

        Dim opt_value As String

#End Region
        opt_value = gedini.getvalue("datenoteprocopt_prg", fnameini)
        If opt_value Is Nothing Then
            datenoteprocopt_prg = 1
        Else
            datenoteprocopt_prg = CInt(Val(opt_value))
        End If
        opt_value = gedini.getvalue("nomarroutprocopt_prg", fnameini)
        If opt_value Is Nothing Then
            nomarroutprocopt_prg = 2
        Else
            nomarroutprocopt_prg = CInt(Val(opt_value))
        End If
        opt_value = gedini.getvalue("chrrelioutprocopt_prg", fnameini)
        If opt_value Is Nothing Then
            chrrelioutprocopt_prg = 2
        Else
            chrrelioutprocopt_prg = CInt(Val(opt_value))
        End If
        opt_value = gedini.getvalue("fammarloutprocopt_prg", fnameini)
        If opt_value Is Nothing Then
            fammarloutprocopt_prg = 3
        Else
            fammarloutprocopt_prg = CInt(Val(opt_value))
        End If
        opt_value = gedini.getvalue("fammarboutprocopt_prg", fnameini)
        If opt_value Is Nothing Then
            fammarboutprocopt_prg = 2
        Else
            fammarboutprocopt_prg = CInt(Val(opt_value))
        End If
    End Sub
    Private Sub proc_indifamcnotepedi(ByRef i As Integer, ByRef j As Integer, _
             ByRef recsin() As commonconstandstrucs.gedcomrec, _
             ByRef recsout() As commonconstandstrucs.gedcomrec)
        ' PEDI "ADOPTED", in any case, gets a fixed text; any other value, and any FAMC NOTE,
        ' keeps its data after the prefix. Both are written at level 1 under the individual.
        If recsin(i).data.ToUpper = "ADOPTED" Then
            recsout(j).level = 1
            recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
            recsout(j).data = "(" & gedouttext(55) & ") " & upfirst(gedouttext(140))
        Else
            recsout(j).level = 1
            recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
            recsout(j).data = "(" & gedouttext(55) & ") " & recsin(i).data
        End If
        j = j + 1
    End Sub
    ''' <summary>
    ''' Looks up the family of the FAMS line above the note and compares its husband id with indiid
    ''' from the last INDI record. The written record is a level-1 NOTE naming the partner in
    ''' parentheses before the FAMS NOTE data.
    ''' </summary>
    Private Sub proc_indifamsnote(ByRef i As Integer, ByRef j As Integer, _
             ByRef recsin() As commonconstandstrucs.gedcomrec, _
             ByRef recsout() As commonconstandstrucs.gedcomrec)
        ' The partner name is empty when none is found, and then the note data is written without
        ' a prefix.
        Dim natoutput As String = famspartnername(i, recsin, dsn, indiid)
        recsout(j).level = 1
        recsout(j).tag = commonconstandstrucs.gedtags.TNOTE
        recsout(j).data = If(natoutput = "", "", "(" & varinlitteral(upfirst(gedouttext(56)), natoutput) & ") ") & recsin(i).data
        j = j + 1
        ' The note's continuation lines follow it one level below it.
        copycontinuations(i, j, recsin, recsout)
    End Sub
End Module
