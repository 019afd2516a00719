' Converts parsed GEDCOM records (gedcomrec entries with level, tag and data) into the output
' records of the oedipus dialect. conversion_out_oedipus walks recsin with the module cursor i,
' builds a space-joined tag path for each record and dispatches on that path. The handlers copy,
' rewrite, fold or buffer each record and write to recsout at the cursor j; both cursors are
' passed ByRef, so a handler can consume subrecords and emit several records. Module flags and the
' famnotes buffer carry state across one individual or family. The next level-0 record, or the end
' of input, calls proc_inidend or proc_endfam to add missing events, place the buffered notes and
' reorder the family. The option values set by opts_oedipus_out or getinidata decide how a family
' without a marriage, and licence or banns events, are written.
Imports System.IO
Imports System.Enum
Imports System.Math

Module conv_uit_oedipus

    Const modnum As Integer = 22

    ''' <summary>
    ''' Option set chosen in opts_oedipus_out: 1 gives fixed option values, 2 reads them through
    ''' getinidata, and 3 clears them to -1 so that proc_endfam and proc_fammarl_oed ask through
    ''' getparameter when they need one.
    ''' </summary>
    Private optset_out As Integer = 1
    ''' <summary>
    ''' Depth of the record being dispatched; it indexes level and totallevel.
    ''' </summary>
    Private currentlevel As Integer
    ''' <summary>
    ''' Shared cursors: i is the recsin record being read and j the next free recsout slot. Handlers
    ''' get both ByRef, so one that consumes subrecords leaves i on the last of them, and one that
    ''' writes several records moves j past them; index 0 of both arrays is not used.
    ''' </summary>
    Private i, j As Integer


    ''' <summary>
    ''' Count of entries in birtnotes(1 to numbirtnotes); proc_inidend writes them under the
    ''' individual's birth event and sets the count back to 0.
    ''' </summary>
    Private numbirtnotes As Integer = 0
    Private birtnotes(250) As gedcomrec
    ''' <summary>
    ''' Count of notes buffered in famnotes by proc_fammarl_oed and proc_divplac; proc_endfam writes
    ''' them next to the family's marriage event and resets the count to 0.
    ''' </summary>
    Private numfamnotes As Integer = 0
    ''' <summary>
    ''' Count of entries in deatnotes, handled by proc_inidend in the same way as the birth notes.
    ''' </summary>
    Private numdeatnotes As Integer = 0

    Private famnotes(250) As gedcomrec
    Private deatnotes(250) As gedcomrec
    ''' <summary>
    ''' level(n) holds the tag name at depth n of the current record chain, and totallevel(n) holds
    ''' the names from depth 0 to n joined by spaces, e.g. "INDI BIRT DATE"; index 9 is the deepest
    ''' level these arrays can hold.
    ''' </summary>
    Private level(9), totallevel(9) As String

    Private actiondone As Boolean
    ''' <summary>
    ''' These mark which kind of level-0 record is open, so that the next level-0 record, or the end
    ''' of input, first closes it with proc_inidend or proc_endfam.
    ''' </summary>
    Private isindi As Boolean = False
    Private isfam As Boolean = False
    ''' <summary>
    ''' Set by a family's MARR record; proc_endfam uses it to choose between adding a marriage event
    ''' and completing the existing one.
    ''' </summary>
    Private marfound As Boolean = False
    ''' <summary>
    ''' Marriage type taken from FAM TYPE or MARR TYPE after normalization; proc_endfam writes it as
    ''' the data of the type record and then clears it.
    ''' </summary>
    Private marrtype As String = ""
    ''' <summary>
    ''' Set when the open individual already has a birth record (and below, a death record), so
    ''' proc_inidend attaches notes to it instead of adding a new event.
    ''' </summary>
    Private birtfound As Boolean = False
    Private deatfound As Boolean = False
    ''' <summary>
    ''' 0 when no type position is pending. FAM MARR stores -j, the output slot of the family's
    ''' first MARR record, and proc_fammarrtype sets it back to 0 once a MARR TYPE has been written;
    ''' proc_endfam uses a negative value to find the MARR that still needs a type.
    ''' </summary>
    Private typset As Integer = 0
    ''' <summary>
    ''' Data set number passed to famspartnername, and used to pick gsets.dc(dsn) in proc_indiresi.
    ''' </summary>
    Private dsn As Integer
    Private datanotetext As String
    ''' <summary>
    ''' Cross-reference id of the open individual, read by proc_indifamsnote.
    ''' </summary>
    Private indiid As String

    ''' <summary>
    ''' Converts recsin into a newly allocated recsout and returns it cut back to the records
    ''' written. Each input record is dispatched on its tag path; a record that opens a new level-0
    ''' block first closes the previous individual or family. Any exception is logged and ends the
    ''' program through stopprog(True).
    ''' </summary>
    Public Sub conversion_out_oedipus(ByRef fsname As String, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec, ByRef seqnum As Integer, ByVal dsnin As Integer)

        Try

            ' When optsetout is -1, the four _oed options are read from the ini file before any
            ' record is converted.
            If optsetout = -1 Then getinidata()

            dsn = dsnin
            ' Room for 1000 output records; slot 0 stays unused, and the array is cut back to j -
            ' 1 at the end.
            ReDim recsout(1000)
            ' Every slot gets an empty data string, so handlers that append to recsout(j).data, as
            ' proc_indiresi does, start from "" rather than Nothing.
            For i = 1 To recsout.GetUpperBound(0)
                recsout(i).data = ""
            Next

            ' The input has to start with a level-0 record, since each path in totallevel is built
            ' from level 0 down. Otherwise the first record is shown in a message and
            ' stopprog(False) is called.
            If recsin(1).level <> 0 Then
                'hierbij zit een fout in de aanlevering

                MsgBox(taalfile.getvalue("_Generalerrormessage", Nothing) + vbCr + recsin(1).level.ToString + " " + Mid(GetName(GetType(gedtags), recsin(1).tag), 2) + " " + recsin(1).data)
                stopprog(False)
            End If

            ' Both cursors start at slot 1, and all per-record flags start cleared.
            i = 1
            j = 1
            isfam = False
            isindi = False
            marfound = False
            birtfound = False
            deatfound = False
            ' The bound is read again on every pass, which matters because the FAM ORDI case
            ' inserts a record into recsin; handlers may also have moved i past the subrecords
            ' they consumed.
            Do While i <= recsin.GetUpperBound(0)

                ' Nothing data becomes "", so handlers can compare and concatenate it.
                If recsin(i).data Is Nothing Then recsin(i).data = ""

                currentlevel = recsin(i).level
                If currentlevel = 0 Then
                    ' Mid(..., 2) drops the first character of the gedtags member name; a level-0
                    ' record starts a new path.
                    level(0) = Mid(GetName(GetType(gedtags), recsin(i).tag), 2)
                    totallevel(0) = level(0)
                Else
                    level(currentlevel) = Mid(GetName(GetType(gedtags), recsin(i).tag), 2)
                    ' The path extends the one held for the level above, which earlier records
                    ' set. Example: records 0 INDI, 1 BIRT, 2 DATE give "INDI", "INDI BIRT" and
                    ' "INDI BIRT DATE".
                    totallevel(currentlevel) = totallevel(currentlevel - 1) + " " + level(currentlevel)
                End If

                actiondone = False

                ' Paths are matched upper-cased. A case with no statement drops the record,
                ' because its parent's handler has already consumed or folded it; Case Else copies
                ' unlisted paths unchanged through recnochange.
                Select Case totallevel(currentlevel).ToUpper

                    ' A family record closes the open individual or family, is copied, and opens a
                    ' new family.
                    Case "FAM"
                        If isindi Then proc_inidend(i, j, recsin, recsout)
                        If isfam Then proc_endfam(i, j, recsin, recsout)
                        isfam = True
                        isindi = False
                        recnochange(i, j, recsin, recsout)
                    Case "FAM CHIL"
                        recnochange(i, j, recsin, recsout)
                    Case "FAM CHIL NOTE"
                        recnochange(i, j, recsin, recsout)
                    Case "FAM WITN"
                        recnochange(i, j, recsin, recsout)
                    Case "FAM DIV"
                        recnochange(i, j, recsin, recsout)
                    Case "FAM DIV CAUS"
                        recnochange(i, j, recsin, recsout)
                    Case "FAM DIV DATE"
                        proc_divdate(i, j, recsin, recsout)
                    Case "FAM DIV NOTE"
                        recnochange(i, j, recsin, recsout)
                    Case "FAM DIV PLAC"
                        ' A divorce place is not copied; proc_divplac turns it into a buffered
                        ' family note.
                        proc_divplac(i, j, recsin, recsout)
                    Case "FAM DIV SOUR"
                        proc_sour(i, j, recsin, recsout)
                    Case "FAM EVEN"
                        recnochange(i, j, recsin, recsout)
                    Case "FAM EVEN DATE"
                        recnochange(i, j, recsin, recsout)
                    Case "FAM EVEN NOTE"
                        recnochange(i, j, recsin, recsout)
                    Case "FAM EVEN PLAC"
                        recnochange(i, j, recsin, recsout)
                    Case "FAM EVEN TYPE"
                        recnochange(i, j, recsin, recsout)
                    Case "FAM HUSB"
                        recnochange(i, j, recsin, recsout)
                    Case "FAM HUSB NOTE"
                        recnochange(i, j, recsin, recsout)
                    ' Banns and licence events are rewritten as a whole by proc_fammarl_oed, which
                    ' reads their subrecords and leaves i on the last of them, so the subrecord
                    ' cases below are empty.
                    Case "FAM MARB"
                        proc_fammarb_oed(i, j, recsin, recsout)
                    Case "FAM MARB DATE"
                    Case "FAM MARB NOTE"
                    Case "FAM MARB PLAC"
                    Case "FAM MARB SOUR"
                    Case "FAM MARB TYPE"
                    Case "FAM MARB WITN"
                    Case "FAM MARL"
                        proc_fammarl_oed(i, j, recsin, recsout, False)
                    Case "FAM MARL DATE"
                    Case "FAM MARL NOTE"
                    Case "FAM MARL PLAC"
                    Case "FAM MARL SOUR"
                    Case "FAM MARL TYPE"
                    Case "FAM MARL WITN"
                    Case "FAM ORDI"
                        ' The ORDI record is rewritten in place to tag 164 and followed by an
                        ' inserted level-2 tag 213 record holding "Religous". Stepping i back one
                        ' makes the loop's increment return to this record, so it is dispatched
                        ' again under its new path.
                        recsin(i).tag = 164
                        insertgedcomrec(recsin, i + 1, -1, 1)
                        recsin(i + 1).level = 2
                        recsin(i + 1).tag = 213
                        recsin(i + 1).data = "Religous"
                        i -= 1
                    ' marfound tells proc_endfam that a marriage exists; typset keeps the output
                    ' slot of the first MARR only, as -j taken before the copy writes to slot j.
                    Case "FAM MARR"
                        marfound = True
                        If typset = 0 Then typset = -j
                        recnochange(i, j, recsin, recsout)
                    Case "FAM MARR DATE"
                        proc_marrdate(i, j, recsin, recsout)
                    Case "FAM MARR NOTE"
                        recnochange(i, j, recsin, recsout)
                    Case "FAM MARR PLAC"
                        recnochange(i, j, recsin, recsout)
                    Case "FAM MARR WITN"
                        recnochange(i, j, recsin, recsout)
                    Case "FAM MARR RELI"
                        proc_reli(i, j, recsin, recsout)
                    Case "FAM MARR SOUR"
                        proc_sour(i, j, recsin, recsout)
                    Case "FAM MARR TYPE"
                        ' A MARR TYPE normalizes the type and clears typset, which tells
                        ' proc_endfam that this marriage already has its type record.
                        proc_fammarrtype(i, j, recsin, recsout)
                    Case "FAM NOTE"
                        recnochange(i, j, recsin, recsout)
                    Case "FAM TYPE"
                        ' FAM TYPE writes nothing itself; its normalized value is kept in marrtype
                        ' for proc_endfam.
                        proc_famtype(i, j, recsin, recsout)
                    Case "FAM SOUR"
                        proc_sour(i, j, recsin, recsout)
                    Case "FAM WIFE"
                        recnochange(i, j, recsin, recsout)
                    Case "FAM WIFE NOTE"
                        recnochange(i, j, recsin, recsout)
                    Case "FAM ORDI"
                        marfound = True
                        If typset = 0 Then typset = -j
                        recsout(j).level = 1
                        recsout(j).tag = 164
                        recsout(j + 1).level = 2
                        recsout(j + 1).tag = 213
                        j += 2

                    ' HEAD, like the other level-0 starts, first closes any open individual or
                    ' family.
                    Case "HEAD"
                        If isindi Then proc_inidend(i, j, recsin, recsout)
                        If isfam Then proc_endfam(i, j, recsin, recsout)
                        isfam = False
                        isindi = False
                        recnochange(i, j, recsin, recsout)
                    Case "HEAD CHAR"
                        recnochange(i, j, recsin, recsout)
                    Case "HEAD DATE"
                        recnochange(i, j, recsin, recsout)
                    Case "HEAD GEDC"
                        recnochange(i, j, recsin, recsout)
                    Case "HEAD GEDC FORM"
                        recnochange(i, j, recsin, recsout)
                    Case "HEAD GEDC VERS"
                        recnochange(i, j, recsin, recsout)
                    Case "HEAD SOUR"
                        recnochange(i, j, recsin, recsout)
                    Case "HEAD SOUR CORP"
                        recnochange(i, j, recsin, recsout)
                    Case "HEAD SOUR CORP ADDR"
                        recnochange(i, j, recsin, recsout)
                    Case "HEAD SOUR NAME"
                        recnochange(i, j, recsin, recsout)
                    Case "HEAD SOUR VERS"
                        recnochange(i, j, recsin, recsout)
                    Case "HEAd SUBM"
                        recnochange(i, j, recsin, recsout)
                    ' Starting an individual closes whatever was open before. The id is the text
                    ' between the first two @ signs of the data: "@I12@" gives "I12".
                    Case "INDI"
                        If isindi Then proc_inidend(i, j, recsin, recsout)
                        If isfam Then proc_endfam(i, j, recsin, recsout)
                        isfam = False
                        isindi = True
                        indiid = Mid(recsin(i).data, InStr(recsin(i).data, "@") + 1)
                        indiid = Left(indiid, InStr(indiid, "@") - 1)
                        recnochange(i, j, recsin, recsout)
                    Case "INDI ADOP"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI ADOP DATE"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI ADOP NOTE"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI ADOP PLAC"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI ADOP DATE"
                        proc_indiadopdate(i, j, recsin, recsout)
                    Case "INDI ADOP SOUR"
                        proc_sour(i, j, recsin, recsout)
                    Case "INDI ADOP TYPE"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI ALIA"
                        proc_alia(i, j, recsin, recsout)
                    ' Marks that the individual has its own birth event, so proc_inidend adds
                    ' none.
                    Case "INDI BIRT"
                        birtfound = True
                        recnochange(i, j, recsin, recsout)
                    Case "INDI BIRT DATE"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI BIRT TIME"
                        proc_birtdate(i, j, recsin, recsout)
                    Case "INDI BIRT NOTE"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI BIRT PLAC"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI BIRT SOUR"
                        proc_sour(i, j, recsin, recsout)
                    Case "INDI BIRT witn"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI BIRT TYPE"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI BURI"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI BURI DATE"
                        proc_buridate(i, j, recsin, recsout)
                    Case "INDI BURI NOTE"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI BURI PLAC"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI BURI SOUR"
                        proc_sour(i, j, recsin, recsout)
                    Case "INDI BURI WITN"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI CHR"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI CHR DATE"
                        proc_chrdate(i, j, recsin, recsout)
                    Case "INDI CHR NOTE"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI CHR WITN"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI CHR PLAC"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI CHR RELI"
                        proc_reli(i, j, recsin, recsout)
                    Case "INDI CHR SOUR"
                        proc_sour(i, j, recsin, recsout)
                    Case "INDI BAPM"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI BAPM DATE"
                        proc_chrdate(i, j, recsin, recsout)
                    Case "INDI BAPM NOTE"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI BAPM WITN"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI BAPM PLAC"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI BAPM RELI"
                        proc_reli(i, j, recsin, recsout)
                    Case "INDI BAPM SOUR"
                        proc_sour(i, j, recsin, recsout)
                    Case "INDI CREM"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI CREM DATE"
                        proc_cremdate(i, j, recsin, recsout)
                    Case "INDI CREM NOTE"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI CREM WITN"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI CREM PLAC"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI CREM SOUR"
                        proc_sour(i, j, recsin, recsout)
                    ' Marks that the individual has its own death event, so proc_inidend adds
                    ' none.
                    Case "INDI DEAT"
                        deatfound = True
                        recnochange(i, j, recsin, recsout)
                    Case "INDI DEAT CAUS"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI DEAT TIME"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI DEAT DATE"
                        proc_deatdate(i, j, recsin, recsout)
                    Case "INDI DEAT NOTE"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI DEAT WITN"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI DEAT PLAC"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI DEAT SOUR"
                        proc_sour(i, j, recsin, recsout)
                    Case "INDI DEAT TYPE"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI EVEN"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI EVEN DATE"
                        proc_evendate(i, j, recsin, recsout)
                    Case "INDI EVEN NOTE"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI EVEN PLAC"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI EVEN SOUR"
                        proc_sour(i, j, recsin, recsout)
                    Case "INDI EVEN TYPE"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI FAMC"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI FAMC NOTE"
                        ' FAMC notes and pedigree records both become level-1 notes of the
                        ' individual, prefixed with gedouttext(55) in brackets.
                        proc_indifamcnotepedi(i, j, recsin, recsout)

                    Case "INDI FAMC PEDI"
                        proc_indifamcnotepedi(i, j, recsin, recsout)
                    Case "INDI FAMS"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI FAMS NOTE"
                        proc_indifamsnote(i, j, recsin, recsout)
                    Case "INDI NAME"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI NAME NICK"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI NAME NOTE"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI NOTE"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI OBJE"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI OBJE FILE"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI OBJE FORM"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI OBJE NOTE"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI OBJE TITL"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI OCCU"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI OCCU DATE"
                        proc_occudate(i, j, recsin, recsout)
                    Case "INDI OCCU NOTE"
                        ' An empty occupation note is dropped.
                        If recsin(i).data <> "" Then recnochange(i, j, recsin, recsout)
                    Case "INDI OCCU PLAC"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI OCCU SOUR"
                        proc_sour(i, j, recsin, recsout)
                    Case "INDI PATR"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI _PATR"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI REFN"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI RELI"
                        ' proc_reli folds the subrecords into one note and leaves i on the last of
                        ' them, so the three paths below emit nothing.
                        proc_reli(i, j, recsin, recsout)
                    Case "INDI RELI SOUR"
                    Case "INDI RELI NOTE"
                    Case "INDI RELI DATE"
                    Case "INDI RESI"
                        ' proc_indiresi reads the address subrecords without moving i, so the loop
                        ' still visits each of them; the empty cases below keep them from being
                        ' copied.
                        proc_indiresi(i, j, recsin, recsout)
                    Case "INDI RESI ADDR"
                    Case "INDI RESI ADDR CITY"
                    Case "INDI RESI ADDR CONT"
                    Case "INDI RESI ADDR CTRY"
                    Case "INDI RESI ADDR POST"
                    Case "INDI RESI CITY"
                    Case "INDI RESI CONT"
                    Case "INDI RESI CTRY"
                    Case "INDI RESI DATE"
                    Case "INDI RESI NOTE"
                    Case "INDI RESI NOTE CONT"
                    Case "INDI RESI PHON"
                    Case "INDI RESI PLAC"
                    Case "INDI RESI ROLE"
                    Case "INDI RESI SOUR"
                    Case "INDI RESI POST"
                    ' RIN records are dropped.
                    Case "INDI RIN"
                    Case "INDI SEX"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI SOUR"
                        ' proc_sour consumes the whole source block and leaves i on its last
                        ' record, so the subpaths below stay empty.
                        proc_sour(i, j, recsin, recsout)
                    Case "INDI SOUR DATE"
                    Case "INDI SOUR NOTE"
                    Case "INDI SOUR FILE"
                    Case "INDI SOUR FORM"
                    Case "INDI SOUR PLAC"
                    Case "INDI SOUR REFN"
                    Case "INDI SOUR REPO"
                    Case "INDI SOUR REPO CALN"
                    Case "INDI SOUR REPO CALN ITEM"
                    Case "INDI SOUR REPO CALN PAGE"
                    Case "INDI SOUR REPO KIND"
                    Case "INDI SOUR REPO NAME"
                    Case "INDI SOUR TEXT"
                    Case "INDI SOUR KIND"
                    Case "INDI SOUR TITL"
                    Case "NOTE"
                        recnochange(i, j, recsin, recsout)
                    Case "NOTE NOTE"
                        recnochange(i, j, recsin, recsout)
                    Case "OBJE"
                        recnochange(i, j, recsin, recsout)
                    Case "OBJE FILE"
                        recnochange(i, j, recsin, recsout)
                    Case "OBJE FORM"
                        recnochange(i, j, recsin, recsout)
                    Case "OBJE NOTE"
                        recnochange(i, j, recsin, recsout)
                    Case "OBJE TITL"
                        recnochange(i, j, recsin, recsout)
                    ' A level-0 RESI record closes the open record and writes nothing; its
                    ' subrecords are dropped by the empty cases that follow.
                    Case "RESI"
                        If isindi Then proc_inidend(i, j, recsin, recsout)
                        If isfam Then proc_endfam(i, j, recsin, recsout)
                        isfam = False
                        isindi = False
                    Case "RESI ADDR"
                    Case "RESI CONT"
                    Case "RESI CTRY"
                    Case "RESI DATE"
                    Case "RESI NOTE"
                    Case "RESI PHON"
                    Case "RESI PLAC"
                    Case "RESI POST"
                    ' A level-0 SOUR closes the open record and is converted by proc_sour in the
                    ' same way as a citation.
                    Case "SOUR"
                        If isindi Then proc_inidend(i, j, recsin, recsout)
                        If isfam Then proc_endfam(i, j, recsin, recsout)
                        isfam = False
                        isindi = False
                        proc_sour(i, j, recsin, recsout)
                    Case "SOUR DATE"

                    Case "SOUR NOTE"
                    Case "SOUR PLAC"
                    Case "SOUR REFN"
                    Case "SOUR REPO"
                    Case "SOUR REPO CALN"
                    Case "SOUR REPO CALN ITEM"
                    Case "SOUR REPO CALN PAGE"
                    Case "SOUR REPO KIND"
                    Case "SOUR REPO NAME"
                    Case "SOUR TEXT"
                    Case "SOUR TITL"
                    Case "SUBM"
                        If isindi Then proc_inidend(i, j, recsin, recsout)
                        If isfam Then proc_endfam(i, j, recsin, recsout)
                        isfam = False
                        isindi = False
                        recnochange(i, j, recsin, recsout)
                    Case "SUBM ADDR"
                        recnochange(i, j, recsin, recsout)
                    Case "SUBM ADDR CONT"
                        recnochange(i, j, recsin, recsout)
                    Case "SUBM ADDR PHON"
                        recnochange(i, j, recsin, recsout)
                    Case "SUBM CHAR"
                        recnochange(i, j, recsin, recsout)
                    Case "SUBM GEDC"
                        recnochange(i, j, recsin, recsout)
                    Case "SUBM GEDC VERS"
                        recnochange(i, j, recsin, recsout)
                    Case "SUBM NAME"
                        recnochange(i, j, recsin, recsout)
                    Case "SUBM SCHEMA"
                        recnochange(i, j, recsin, recsout)
                    Case "TRLR"
                        recnochange(i, j, recsin, recsout)
                    ' These paths are passed, with their full path, i, j and both arrays, to
                    ' conv_in_melvilin.procmelvilinspecials.
                    Case "INDI ASSO", "INDI _INQUBIRT", "INDI _INQURELA", "INDI _INQUCHIL", "INDI _INQUDEAT", "INDI _INQUVAR1", "INDI _INQUVAR2", "INDI _INQUVAR3", "INDI _INQUVAR1CAT", "INDI _INQUVAR2CAT", "INDI _INQUVAR3CAT", "INDI _HIDENOTE", "INDI _PRIVATE", "INDI _NOCHECK", "INDI _BOLD", "INDI _ITALIC", "INDI _UNDERLINE", "INDI _COLOR", "INDI _NOCOLOR", "INDI _REFERENCE", "FAM HUSB _QUAY", "FAM WIFE _QUAY", "FAM CHIL _QUAY"


                        'zorgen dat alle melvilin level aanpassingen hierin verwerkt zitten
                        conv_in_melvilin.procmelvilinspecials(i, j, recsin, recsout, totallevel(currentlevel))


                    Case Else

                        recnochange(i, j, recsin, recsout)
                End Select

                ' Moves past the record just handled. Handlers that consumed subrecords left i on
                ' the last one, so this lands on the next unhandled record.
                i += 1
            Loop

            'laatste shit afhandelen
            If isindi Then proc_inidend(i, j, recsin, recsout)
            ' Closing after the loop writes the added events and buffered notes of the last
            ' individual or family.
            If isfam Then proc_endfam(i, j, recsin, recsout)

            ' j is the next free slot, so slots 1 to j - 1 hold the output; e.g. j = 57 leaves
            ' recsout(0 to 56).
            ReDim Preserve recsout(j - 1)

        Catch ex As Exception

            ' The message, the exception text with its stack trace, and any inner exception are
            ' logged before the program is stopped.
            logsconsolelog("Een fout weerhoudt het systeem ervan verder te gaan, gebruik de gegevens hieronder om de fout te melden" + vbCrLf + ex.Message + ex.StackTrace, fnumlog, Nothing, True, True)
            If ex.InnerException IsNot Nothing Then
                logsconsolelog(ex.InnerException.ToString + vbCrLf + System.Environment.StackTrace, fnumlog, Nothing, True, True)
            End If

            stopprog(True)
        End Try
    End Sub

    ''' <summary>
    ''' Asks for the option set of the output dialect and fills the four _oed options from it.
    ''' </summary>
    Public Sub opts_oedipus_out()
        optset_out = getparameter("optset", optsetout, "_welke set opties voor het uitvoer dialect moet worden gebruikt", optset_options, optsetout, "*##*", "*##*")

        Select Case optset_out
            ' Set 1 uses the same values that getinidata falls back to when the ini has no entry:
            ' 2, 2, 3 and 2.
            Case 1
                nomarroutprocopt_oed = 2
                chrrelioutprocopt_oed = 2
                fammarloutprocopt_oed = 3
                fammarboutprocopt_oed = 2

            Case 2
                getinidata()
            ' Set 3 clears each option to -1. proc_endfam asks for nomarroutprocopt_oed when it
            ' finds -1, and under this set proc_fammarl_oed asks for the licence or banns option
            ' on each call.
            Case 3
                nomarroutprocopt_oed = -1
                chrrelioutprocopt_oed = -1
                fammarloutprocopt_oed = -1
                fammarboutprocopt_oed = -1
        End Select

    End Sub

    ''' <summary>
    ''' Writes the record at level 1, so it sits directly under the individual rather than under
    ''' FAMC, with its data after the bracketed prefix. i is not moved, so any subrecords are
    ''' dispatched by the main loop.
    ''' </summary>
    Private Sub proc_indifamcnotepedi(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = 1
        recsout(j).tag = 168
        recsout(j).data = "(" + upfirst(gedouttext(55)) + ") " + recsin(i).data
        j += 1
    End Sub

    ''' <summary>
    ''' famspartnername, given this record, dsn and the individual's id, names the partner. With a
    ''' name, the note starts with "(" plus varinlitteral of gedouttext(56) and that name plus ":)
    ''' "; e.g. partner "Jan" puts that bracketed text before the note. With no name, only the note
    ''' text is written.
    ''' </summary>
    Private Sub proc_indifamsnote(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Dim partnername As String = famspartnername(i, recsin, dsn, indiid)
        recsout(j).level = 1
        recsout(j).tag = 168
        recsout(j).data = If(partnername = "", "", "(" + varinlitteral(upfirst(gedouttext(56)), partnername) + ":) ") + recsin(i).data
        j += 1
        ' The note's continuation lines follow it one level below it.
        copycontinuations(i, j, recsin, recsout)
    End Sub

    ''' <summary>
    ''' Normalizes a family type by its first six upper-cased characters and stores it only in
    ''' marrtype. Example: "Living together" gives "LIVING" and so "Partners"; "non-married" gives
    ''' "NON-MA" and so "UNKNOWN". The five-letter "EXTRA" test matches only a value exactly five
    ''' characters long, and any other value is kept as written.
    ''' </summary>
    Private Sub proc_famtype(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        marrtype = recsin(i).data
        Dim left6 As String = Left(marrtype.ToUpper, 6)
        If left6 = "LIVING" Then
            marrtype = "Partners"
        ElseIf left6 = "NON MA" Or left6 = "NON-MA" Or left6 = "NONMAR" Or left6 = "EXTRA" Or left6 = "EXTRA-" Or left6 = "EXTRAM" Then
            marrtype = "UNKNOWN"
        End If
    End Sub
    ''' <summary>
    ''' Closes a family record. It first makes sure a marriage event with a type exists and places
    ''' the buffered famnotes after it. It then resets the family state, optionally fills in a
    ''' missing date or place on the marriages, and finally reorders the family's output records. It
    ''' has to run while j still points just past the family's last record.
    ''' </summary>
    Private Sub proc_endfam(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Dim pos As Integer
        Dim recindex, subindex As Integer

        ' No MARR in this family: an event with tag 164 and a level-2 tag 213 record is added from
        ' marrtype or, when marrtype is empty, according to nomarroutprocopt_oed.
        If marfound = False Then
            Select Case marrtype
                Case ""
                    'flag zit nog niet in selectie dus afhandelen volgens standaardwaarden
                    If nomarroutprocopt_oed = -1 AndAlso optset_out = 3 Then getparameter("nomarroutprocopt_oed", nomarroutprocopt_oed, nomarroutprocopt_oed_question, nomarroutprocopt_oed_options, 2, "*##*", "*##*")
                    ' Option 1 adds an "Unknown" event only when there are notes to carry, option
                    ' 2 always adds a "Civil" one, and option 3 always adds an "Unknown" one. Any
                    ' other value adds nothing, and the buffered notes are then discarded by the
                    ' reset below.
                    Select Case nomarroutprocopt_oed
                        Case 1
                            If numfamnotes > 0 Then
                                recsout(j).level = 1
                                recsout(j).tag = 164
                                recsout(j + 1).level = 2
                                recsout(j + 1).tag = 213
                                recsout(j + 1).data = "Unknown"
                                j += 2
                                For notenum As Integer = 1 To numfamnotes
                                    recsout(j) = famnotes(notenum)
                                    j += 1
                                Next
                            End If
                        Case 2
                            recsout(j).level = 1
                            recsout(j).tag = 164
                            recsout(j + 1).level = 2
                            recsout(j + 1).tag = 213
                            recsout(j + 1).data = "Civil"
                            j += 2
                            If numfamnotes > 0 Then
                                For notenum As Integer = 1 To numfamnotes
                                    recsout(j) = famnotes(notenum)
                                    j += 1
                                Next
                            End If
                        Case 3
                            recsout(j).level = 1
                            recsout(j).tag = 164
                            recsout(j + 1).level = 2
                            recsout(j + 1).tag = 213
                            recsout(j + 1).data = "Unknown"
                            j += 2
                            If numfamnotes > 0 Then
                                For notenum As Integer = 1 To numfamnotes
                                    recsout(j) = famnotes(notenum)
                                    j += 1
                                Next
                            End If
                    End Select

                ' A type taken from FAM TYPE becomes the data of the added event's tag 213 record,
                ' followed by the buffered notes.
                Case Else

                    recsout(j).level = 1
                    recsout(j).tag = 164
                    recsout(j + 1).level = 2
                    recsout(j + 1).tag = 213
                    recsout(j + 1).data = marrtype
                    j += 2
                    If numfamnotes > 0 Then
                        For notenum As Integer = 1 To numfamnotes
                            recsout(j) = famnotes(notenum)
                            j += 1
                        Next
                    End If
            End Select

        ElseIf marfound And typset < 0 Then

            ' MARR exists but received no MARR TYPE. The search starts at the saved slot of the
            ' first MARR and walks forward to the first level-0 or "1 MARR" record. In both cases
            ' pos goes back to the saved slot and one record is inserted after it; when the match
            ' was level 0, the saved slot is also rewritten to level 1 tag 164.
            pos = -typset
            Do While pos >= 1
                If recsout(pos).level = 0 Or recsout(pos).level.ToString + " " + Mid(GetName(GetType(gedtags), recsout(pos).tag), 2) = "1 MARR" Then
                    Select Case recsout(pos).level
                        Case 0
                            pos = -typset
                            insertgedcomrec(recsout, pos + 1, -1, 1)
                            recsout(pos).level = 1
                            recsout(pos).tag = 164
                            j += 1
                        Case 1
                            pos = -typset
                            insertgedcomrec(recsout, pos + 1, -1, 1)
                            j += 1
                    End Select

                    ' The inserted record holds "Civil" when no type is known, otherwise marrtype.
                    ' Example: a first MARR at slot 12 with j = 20 puts the type record at 13 and
                    ' leaves j at 21.
                    Select Case marrtype
                        Case ""
                            recsout(pos + 1).level = 2
                            recsout(pos + 1).tag = 213
                            recsout(pos + 1).data = "Civil"
                        Case Else
                            recsout(pos + 1).level = 2
                            recsout(pos + 1).tag = 213
                            recsout(pos + 1).data = marrtype
                    End Select

                    Exit Do
                End If
                pos += 1
            Loop

            ' The buffered notes are inserted right after the MARR record, ahead of the type
            ' record, and j moves by their count; the final reorder puts the MARR's subrecords in
            ' order.
            If numfamnotes > 0 Then
                insertgedcomrec(recsout, pos + 1, -1, numfamnotes)
                pos += 1
                For notenum As Integer = 1 To numfamnotes
                    recsout(pos) = famnotes(notenum)
                    pos += 1
                Next
                j += numfamnotes
            End If

        Else 'hier iss marfound and typset > 0
            'positie bepalen en toevoegen alle data

            pos = j - 1
            ' Here the MARR already has its type (typset is 0). The search goes back to the last
            ' "1 MARR" before j, and the notes are inserted after it.
            Do Until (recsout(pos).level.ToString + " " + Mid(GetName(GetType(gedtags), recsout(pos).tag), 2)) = "1 MARR"
                pos -= 1
            Loop

            If numfamnotes > 0 Then
                insertgedcomrec(recsout, pos + 1, -1, numfamnotes)
                pos += 1
                For notenum As Integer = 1 To numfamnotes
                    recsout(pos) = famnotes(notenum)
                    pos += 1
                Next
                j += numfamnotes
            End If

        End If

        ' Family state is cleared before the optional completion and the reorder, which work only
        ' on recsout.
        typset = 0
        marfound = False
        isfam = False

        numfamnotes = 0
        marrtype = ""

        ' When procopt_completefams is 2, the family's tag 164 events are collected from its
        ' level-0 record onwards, with their level-2 DATE, PLAC and TYPE data; the arrays are used
        ' from index 1 for one or two events.
        If procopt_completefams = 2 Then
            Dim mcttp(2) As String
            Dim marrdate(2) As String
            Dim marrplac(2) As String
            Dim countmarr As Integer = 0
            Dim marrlocation(2) As Integer
            Dim mi As Integer
            ' Finds the family's level-0 record by scanning back from the last written slot.
            For mi = j - 1 To 1 Step -1
                If recsout(mi).level = "0" Then Exit For
            Next
            For recindex = mi To recsout.GetUpperBound(0)
                If recsout(recindex).tag = 164 Then
                    countmarr += 1
                    marrlocation(countmarr) = recindex
                    For subindex = recindex + 1 To recsout.GetUpperBound(0)
                        If recsout(subindex).level = 1 Then Exit For
                        If recsout(subindex).level.ToString + " " + Mid(GetName(GetType(gedtags), recsout(subindex).tag), 2) = "2 DATE" Then marrdate(countmarr) = recsout(subindex).data
                        If recsout(subindex).level.ToString + " " + Mid(GetName(GetType(gedtags), recsout(subindex).tag), 2) = "2 PLAC" Then marrplac(countmarr) = recsout(subindex).data
                        If recsout(subindex).level.ToString + " " + Mid(GetName(GetType(gedtags), recsout(subindex).tag), 2) = "2 TYPE" Then mcttp(countmarr) = recsout(subindex).data
                    Next
                End If
            Next

            ' With two events, a religious one that has neither place nor date borrows from the
            ' civil one. It takes the civil date, prefixed with ABT unless that text is already in
            ' it ("12 MAY 1890" becomes "ABT 12 MAY 1890"), plus note text 57. Failing that, it
            ' takes the civil place plus note text 58.
            If countmarr = 2 Then
                mi = 1
                Do
                    If mcttp(mi).ToUpper = "RELIGIOUS" And marrplac(mi) Is Nothing And marrdate(mi) Is Nothing Then
                        ' l is the other of the two events: 3 - 1 = 2 and 3 - 2 = 1.
                        Dim l As Integer = 3 - mi
                        If mcttp(l).ToUpper = "CIVIL" Then
                            If Not marrdate(l) Is Nothing Then
                                insertgedcomrec(recsout, marrlocation(mi) + 1, -1, 2)
                                j += 2
                                If InStr(marrdate(l), "ABT") = 0 Then marrdate(l) = "ABT " + marrdate(l)
                                recsout(marrlocation(mi) + 1).level = 2
                                recsout(marrlocation(mi) + 1).tag = 168
                                recsout(marrlocation(mi) + 1).data = marrdate(l)
                                recsout(marrlocation(mi) + 2).level = 2
                                recsout(marrlocation(mi) + 2).tag = 168
                                recsout(marrlocation(mi) + 2).data = gedouttext(57)
                            ElseIf Not marrplac(l) Is Nothing Then
                                insertgedcomrec(recsout, marrlocation(mi) + 1, -1, 2)
                                j += 2
                                recsout(marrlocation(mi) + 1).level = 2
                                recsout(marrlocation(mi) + 1).tag = 180
                                recsout(marrlocation(mi) + 1).data = marrplac(l)
                                recsout(marrlocation(mi) + 2).level = 2
                                recsout(marrlocation(mi) + 2).tag = 168
                                recsout(marrlocation(mi) + 2).data = gedouttext(58)
                            Else
                                ' With neither on the civil marriage, both get gedouttext(59) as
                                ' their place; the first insert moves a later marriage down.
                                insertgedcomrec(recsout, marrlocation(l) + 1, -1, 1)
                                j += 1
                                recsout(marrlocation(l) + 1).level = 2
                                recsout(marrlocation(l) + 1).tag = 180
                                recsout(marrlocation(l) + 1).data = gedouttext(59)
                                If marrlocation(l) < marrlocation(mi) Then marrlocation(mi) += 1
                                insertgedcomrec(recsout, marrlocation(mi) + 1, -1, 1)
                                j += 1
                                recsout(marrlocation(mi) + 1).level = 2
                                recsout(marrlocation(mi) + 1).tag = 180
                                recsout(marrlocation(mi) + 1).data = gedouttext(59)
                            End If
                            ' The first religious event whose other event is civil is completed,
                            ' and the search stops.
                            Exit Do
                        End If
                    End If
                    mi += 1
                Loop While mi <= 2
            ElseIf countmarr = 1 Then
                ' A single event with neither date nor place gets a level-2 tag 180 record holding
                ' gedouttext(59).
                If marrdate(1) Is Nothing And marrplac(1) Is Nothing Then
                    insertgedcomrec(recsout, marrlocation(1) + 1, -1, 1)
                    j += 1
                    recsout(marrlocation(1) + 1).level = 2
                    recsout(marrlocation(1) + 1).tag = 180
                    recsout(marrlocation(1) + 1).data = gedouttext(59)
                End If
            End If
        End If

        'hier het laatste verzorgingsgeupdate toevoegen
        Dim fn(250) As gedcomrec

        ' Reordering: the family's records run from its level-0 slot stofrec to endofrec = j - 1.
        ' They are rebuilt in fn, which is then copied back over the same slots.
        Dim endofrec As Integer = j - 1
        Dim stofrec As Integer = j - 2
        Do Until recsout(stofrec).level = "0"
            stofrec -= 1
        Loop


        ' fn is filled from 1 with the level-0 record, every 1 HUSB, every 1 WIFE and every 1
        ' CHIL. Then come each 1 MARR with its TYPE, DATE and PLAC and then its other subrecords,
        ' and finally each remaining record in its original order. Each copied source gets level
        ' 255, which no later test matches, so no record is taken twice.
        Dim k As Integer = 1
        fn(k) = recsout(stofrec)
        recsout(stofrec).level = 255
        k = 2
        For recindex = stofrec To endofrec
            If recsout(recindex).level.ToString + " " + Mid(GetName(GetType(gedtags), recsout(recindex).tag), 2) = "1 HUSB" Then
                fn(k) = recsout(recindex)
                k += 1
                recsout(recindex).level = 255
            End If
        Next
        For recindex = stofrec To endofrec
            If recsout(recindex).level.ToString + " " + Mid(GetName(GetType(gedtags), recsout(recindex).tag), 2) = "1 WIFE" Then
                fn(k) = recsout(recindex)
                k += 1
                recsout(recindex).level = 255
            End If
        Next
        For recindex = stofrec To endofrec
            If recsout(recindex).level.ToString + " " + Mid(GetName(GetType(gedtags), recsout(recindex).tag), 2) = "1 CHIL" Then
                fn(k) = recsout(recindex)
                k += 1
                recsout(recindex).level = 255
            End If
        Next
        For recindex = stofrec To endofrec
            If recsout(recindex).level.ToString + " " + Mid(GetName(GetType(gedtags), recsout(recindex).tag), 2) = "1 MARR" Then
                Dim indx, i2 As Integer

                indx = recindex
                ' Finds the end of this MARR's block: the first later record that is not yet taken
                ' and is below level 2. If none is found, the For leaves i2 at endofrec + 1, so
                ' the decrement still gives the last record.
                For i2 = recindex + 1 To endofrec
                    If Not recsout(i2).level = 255 And recsout(i2).level < 2 Then Exit For
                Next
                i2 -= 1

                fn(k) = recsout(indx) : k += 1
                recsout(indx).level = 255
                For subindex = indx To i2
                    If recsout(subindex).level.ToString + " " + Mid(GetName(GetType(gedtags), recsout(subindex).tag), 2) = "2 TYPE" Then
                        fn(k) = recsout(subindex)
                        k += 1
                        recsout(subindex).level = 255
                    End If
                Next
                For subindex = indx To i2
                    If recsout(subindex).level.ToString + " " + Mid(GetName(GetType(gedtags), recsout(subindex).tag), 2) = "2 DATE" Then
                        fn(k) = recsout(subindex)
                        k += 1
                        recsout(subindex).level = 255
                    End If
                Next
                For subindex = indx To i2
                    If recsout(subindex).level.ToString + " " + Mid(GetName(GetType(gedtags), recsout(subindex).tag), 2) = "2 PLAC" Then
                        fn(k) = recsout(subindex)
                        k += 1
                        recsout(subindex).level = 255
                    End If
                Next
                For subindex = indx To i2
                    If recsout(subindex).level <> 255 Then
                        fn(k) = recsout(subindex)
                        k += 1
                        recsout(subindex).level = 255
                    End If
                Next


            End If
        Next
        For recindex = stofrec To endofrec
            If recsout(recindex).level <> 255 Then
                fn(k) = recsout(recindex)
                k += 1
                recsout(recindex).level = 255
            End If
        Next

        ' Entry k of fn goes back to slot stofrec + k - 1; e.g. with stofrec = 40, fn(1) returns
        ' to recsout(40). The number of records is unchanged, so j stays valid.
        For recindex = stofrec To endofrec
            recsout(recindex) = fn(recindex - stofrec + 1)
        Next



    End Sub

    ''' <summary>
    ''' Closes an individual. It adds a birth event (tag 103) and a death event (tag 126) when the
    ''' individual has none, and places the buffered birth and death notes under them at level 2. It
    ''' resets the flags and counts, and may drop the last tag 110 record when that record has no
    ''' subrecords.
    ''' </summary>
    Private Sub proc_inidend(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        If birtfound = False Then
            recsout(j).level = 1
            recsout(j).tag = 103
            ' The new event is written at j and its notes in j + 1 to j + numbirtnotes, after
            ' insertgedcomrec has made room there; j then moves past both. Example: j = 30 with
            ' two notes puts the event at 30, the notes at 31 and 32, and j at 33.
            If numbirtnotes > 0 Then
                insertgedcomrec(recsout, j + 1, -1, (birtnotes.GetUpperBound(0)))
                For count = 1 To numbirtnotes
                    recsout(j + count).level = 2
                    recsout(j + count).tag = 168
                    recsout(j + count).data = birtnotes(count).data
                Next
            End If
            j = j + 1 + numbirtnotes
        Else
            ' With an existing birth event, the search goes back to the last "1 BIRT" before j and
            ' then forward to the next level-1 record or to j. The notes are inserted at that
            ' point, which is the end of the birth block.
            Dim count As Integer = j - 1
            Do Until (recsout(count).level.ToString + " " + Mid(GetName(GetType(gedtags), recsout(count).tag), 2)) = "1 BIRT"
                count -= 1
            Loop
            count += 1
            Do Until recsout(count).level = "1" Or count = j
                count += 1
            Loop
            insertgedcomrec(recsout, count, -1, numbirtnotes)
            For k = 1 To numbirtnotes
                recsout(count + k - 1).level = 2
                recsout(count + k - 1).tag = 168
                recsout(count + k - 1).data = birtnotes(k).data
            Next
            j = j + numbirtnotes
        End If
        ' Death is handled the same way as birth, using the death flag, the death notes and tag
        ' 126.
        If deatfound = False Then
            recsout(j).level = 1
            recsout(j).tag = 126
            If numdeatnotes > 0 Then
                insertgedcomrec(recsout, j + 1, -1, (deatnotes.GetUpperBound(0)))
                For count = 1 To numdeatnotes
                    recsout(j + count).level = 2
                    recsout(j + count).tag = 168
                    recsout(j + count).data = deatnotes(count).data
                Next
            End If
            j = j + 1 + numdeatnotes
        Else
            Dim count As Integer = j - 1
            Do Until (recsout(count).level.ToString + " " + Mid(GetName(GetType(gedtags), recsout(count).tag), 2)) = "1 DEAT"
                count -= 1
            Loop
            count += 1
            Do Until recsout(count).level = "1" Or count = j
                count += 1
            Loop
            insertgedcomrec(recsout, count, -1, numdeatnotes)
            For k = 1 To numdeatnotes
                recsout(count + k - 1).level = 2
                recsout(count + k - 1).tag = 168
                recsout(count + k - 1).data = deatnotes(k).data
            Next
            j = j + numdeatnotes
        End If
        birtfound = False
        deatfound = False
        numbirtnotes = 0
        numdeatnotes = 0

        ' Looks back from the last written record for a tag 110 record, stopping at the
        ' individual's level-0 record. If that record is the last one, it is cut off by lowering
        ' j. If the record after it is level 1, it has no subrecords and is removed with
        ' removegedcomrec, and j drops by one.
        Dim countofunknown As Integer = j - 1
        Do Until recsout(countofunknown).level = 0 Or recsout(countofunknown).tag = 110
            countofunknown -= 1
        Loop
        If recsout(countofunknown).level <> 0 Then
            If countofunknown = j - 1 Then
                j = j - 1
            ElseIf recsout(countofunknown + 1).level = 1 Then
                removegedcomrec(recsout, countofunknown)
                j = j - 1
            End If
        End If
        isindi = False
    End Sub

    ''' <summary>
    ''' Converts a licence event, or a banns event when ismarb is True, at record i. It scans the
    ''' whole family for hints that pick a descriptive text and gathers the event's type, date,
    ''' place, source and other subrecords into a sentence. It then follows the licence or banns
    ''' option: copy the event, buffer its text as family notes for proc_endfam, choose between
    ''' those two, or drop it. On return, i is on the event's last subrecord.
    ''' </summary>
    Private Sub proc_fammarl_oed(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec, ByRef ismarb As Boolean)
        'hier variabele teksten aanmaken voor de fammarl of fammarb

        'op basis van typesft , evt religielft en rootnotefields ook datanote samenstellen

        Dim datanote1, datanote2 As String
        Dim selnote As String
        Dim selcode As Integer

        Dim fivar As Boolean = False
        Dim relfound As Boolean = False
        Dim unknfound As Boolean = False
        Dim civilfound As Boolean = False
        Dim partnersfound As Boolean = False
        Dim uhusbfound As Boolean = False
        Dim uinfofound As Boolean = False

        'controle op aanwezigheid hint op welke datanote nodig is
        Dim ii As Integer = i

        ' Walks back to the family's level-0 record; the loop below then goes forward over the
        ' whole family up to the next level-0 record.
        Dim recindex As Integer = i - 1
        Do Until recsin(recindex).level = "0"
            recindex -= 1
        Loop
        recindex += 1

        Do Until recindex > recsin.GetUpperBound(0)
            If recsin(recindex).level = 0 Then Exit Do
            ' Tags 163 and 161 anywhere in the family set uinfofound and fivar. A record whose tag
            ' name and data read, e.g., "TYPE Religious" sets relfound; likewise REGISTERED sets
            ' partnersfound, PARTNERS sets uhusbfound, CIVIL sets civilfound and UNKNOWN sets
            ' unknfound.
            If recsin(recindex).tag = 163 Then uinfofound = True
            If recsin(recindex).tag = 161 Then fivar = True
            If (Mid(GetName(GetType(gedtags), recsin(recindex).tag), 2) + " " + recsin(recindex).data).ToUpper = "TYPE REGISTERED" Then partnersfound = True
            If (Mid(GetName(GetType(gedtags), recsin(recindex).tag), 2) + " " + recsin(recindex).data).ToUpper = "TYPE RELIGIOUS" Then relfound = True
            If (Mid(GetName(GetType(gedtags), recsin(recindex).tag), 2) + " " + recsin(recindex).data).ToUpper = "TYPE PARTNERS" Then uhusbfound = True
            If (Mid(GetName(GetType(gedtags), recsin(recindex).tag), 2) + " " + recsin(recindex).data).ToUpper = "TYPE CIVIL" Then civilfound = True
            If (Mid(GetName(GetType(gedtags), recsin(recindex).tag), 2) + " " + recsin(recindex).data).ToUpper = "TYPE UNKNOWN" Then unknfound = True
            recindex += 1
        Loop
        'indien vastgesteld welk datanote nodig is dit nu bepalen
        If partnersfound = False And uhusbfound = False And relfound = False And civilfound = False Then unknfound = True
        ' Religious or civil types give gedouttext(61), registered types give 63, partners types
        ' give 64, and any other case gives 61. When tags 163 and 161 were both seen, the MARB
        ' text (datanote1) uses 60, or 62 for registered or partners, instead.
        If relfound = True Or civilfound = True Then
            If uinfofound And fivar Then
                datanote1 = gedouttext(60)
                datanote2 = gedouttext(61)
            Else
                datanote1 = gedouttext(61)
                datanote2 = gedouttext(61)
            End If
        Else
            If partnersfound = True Then
                If uinfofound And fivar Then
                    datanote1 = gedouttext(62)
                    datanote2 = gedouttext(63)
                Else
                    datanote1 = gedouttext(63)
                    datanote2 = gedouttext(63)
                End If
            Else
                If uhusbfound = True Then
                    If uinfofound And fivar Then
                        datanote1 = gedouttext(62)
                        datanote2 = gedouttext(64)
                    Else
                        datanote1 = gedouttext(64)
                        datanote2 = gedouttext(64)
                    End If
                Else
                    If uinfofound And fivar Then
                        datanote1 = gedouttext(60)
                        datanote2 = gedouttext(61)
                    Else
                        datanote1 = gedouttext(61)
                        datanote2 = gedouttext(61)
                    End If
                End If
            End If
        End If

        ' Banns use datanote1 and fammarboutprocopt_oed; licences use datanote2 and
        ' fammarloutprocopt_oed. Under option set 3, the option is asked through getparameter on
        ' every call.
        If ismarb Then
            If optset_out = 3 Then getparameter("fammarboutprocopt_oed", fammarboutprocopt_oed, fammarboutprocopt_oed_question, fammarboutprocopt_oed_options, fammarboutprocopt_oed, "*##*", "*##*")
            selcode = fammarboutprocopt_oed
            selnote = datanote1
        Else
            If optset_out = 3 Then getparameter("fammarloutprocopt_oed", fammarloutprocopt_oed, fammarloutprocopt_oed_question, fammarloutprocopt_oed_options, fammarloutprocopt_oed, "*##*", "*##*")
            selcode = fammarloutprocopt_oed
            selnote = datanote2
        End If

        'beslisboom subset opties aanroepen
        '//////////////////////////////////

        Dim nt1, mctp, plac, sour, date1 As String
        Dim datanotetext As String

        'klaarzetten datanote informatie
        recindex = 1 + i
        nt1 = ""
        mctp = ""
        plac = ""
        sour = ""
        date1 = ""

        ' Collects every record below the event until the next record under level 2. Level-2 TYPE
        ' data becomes gedouttext(65) for CIVIL, gedouttext(66) for RELIGIOUS, or the data itself;
        ' SOUR, DATE and PLAC values are kept. Any other record, level 3 included, is appended to
        ' nt1 after a vbCr.
        Do Until recindex > recsin.GetUpperBound(0)
            If recsin(recindex).level < 2 Then Exit Do
            If recsin(recindex).level.ToString + " " + Mid(GetName(GetType(gedtags), recsin(recindex).tag), 2) = "2 TYPE" Then
                Select Case recsin(recindex).data.ToUpper
                    Case "CIVIL"
                        mctp = gedouttext(65)
                    Case "RELIGIOUS"
                        mctp = gedouttext(66)
                    Case Else
                        mctp = recsin(recindex).data
                End Select
            ElseIf recsin(recindex).level.ToString + " " + Mid(GetName(GetType(gedtags), recsin(recindex).tag), 2) = "2 SOUR" Then
                sour = recsin(recindex).data
            ElseIf recsin(recindex).level.ToString + " " + Mid(GetName(GetType(gedtags), recsin(recindex).tag), 2) = "2 DATE" Then
                procdate(recsin(recindex).data)
                date1 = recsin(recindex).data
            ElseIf recsin(recindex).level.ToString + " " + Mid(GetName(GetType(gedtags), recsin(recindex).tag), 2) = "2 PLAC" Then
                plac = recsin(recindex).data
            Else
                nt1 = nt1 + vbCr + recsin(recindex).data
            End If
            recindex += 1
        Loop

        ' A missing date is replaced by gedouttext(67) in the text.
        If date1 = "" Then date1 = gedouttext(67)
        ' Builds the sentence: the date piece, a place piece when there is a place, the chosen
        ' text, and a type piece when there is a type, then a full stop. With a source,
        ' gedouttext(72) and the source follow. Each piece comes from varinlitteral with a
        ' gedouttext template and a value.
        datanotetext += (varinlitteral(gedouttext(68), date1))
        If plac <> "" Then datanotetext += (varinlitteral(gedouttext(69), plac))
        datanotetext += (varinlitteral(gedouttext(70), selnote))
        If mctp <> "" Then datanotetext += (varinlitteral(gedouttext(71), mctp))
        datanotetext += "."

        If sour <> "" Then datanotetext = datanotetext + " " + (upfirst(gedouttext(72))) + ": " + sour + "."

        ' Option 1 writes a level-1 tag 163 record and walks the subrecords itself. Tag 168 notes
        ' are buffered in famnotes with the chosen text in brackets in front, each tag 161 record
        ' adds another level-1 tag 163 record, and the rest is copied by recnochange.
        Select Case selcode
            Case 1
                recsout(j).level = 1
                recsout(j).tag = 163
                j += 1
                i += 1
                Do While i <= recsin.GetUpperBound(0)
                    If recsin(i).level < 2 Then Exit Do
                    If recsin(i).tag = 168 Then
                        numfamnotes += 1
                        famnotes(numfamnotes).level = recsin(i).level
                        famnotes(numfamnotes).tag = recsin(i).tag
                        famnotes(numfamnotes).data = "(" + selnote + ") " + recsin(i).data
                    ElseIf recsin(i).tag = 161 Then
                        recsout(j).level = 1
                        recsout(j).tag = 163
                        j += 1
                    Else
                        recnochange(i, j, recsin, recsout)
                    End If
                    i += 1
                Loop
            ' Option 2 writes nothing now: the sentence becomes the next family note, and each nt1
            ' line becomes a further note. Example: nt1 = vbCr + "a" + vbCr + "b" gives the notes
            ' "(text) a" and "(text) b"; dropping the leading vbCr on each pass is what separates
            ' the lines.
            Case 2
                numfamnotes += 1
                'eerste lijn bevat het datanote gebeuren
                famnotes(numfamnotes).level = 2
                famnotes(numfamnotes).tag = 168
                famnotes(numfamnotes).data = datanotetext
                'tweede line bevat alles wat uit de oude data overgenomen mag worden
                Do While Len(nt1) > 0
                    nt1 = Mid(nt1, 2)
                    numfamnotes += 1

                    If InStr(nt1, vbCr) > 0 Then
                        famnotes(numfamnotes).level = 2
                        famnotes(numfamnotes).tag = 168
                        famnotes(numfamnotes).data = "(" + selnote + ") " + Left(nt1, InStr(nt1, vbCr) - 1)
                        nt1 = Mid(nt1, InStr(nt1, vbCr))
                    Else
                        famnotes(numfamnotes).level = 2
                        famnotes(numfamnotes).tag = 168
                        famnotes(numfamnotes).data = "(" + selnote + ") " + nt1
                        nt1 = ""
                    End If
                Loop
                'en alle overige data wegsmijten

            Case 3
                ' Option 3 buffers notes as option 2 does when the event has a type of its own or
                ' the family had no type hint, and otherwise copies the event as option 1 does.
                ' And binds before Or, so the four flag tests form one group.
                If (mctp = "") = False Or civilfound = False And relfound = False And partnersfound = False And uhusbfound = False Then
                    numfamnotes += 1
                    'eerste lijn bevat het datanote gebeuren
                    famnotes(numfamnotes).level = 2
                    famnotes(numfamnotes).tag = 168
                    famnotes(numfamnotes).data = datanotetext
                    'tweede line bevat alles wat uit de oude data overgenomen mag worden
                    Do While Len(nt1) > 0
                        nt1 = Mid(nt1, 2)
                        numfamnotes += 1

                        If InStr(nt1, vbCr) > 0 Then
                            famnotes(numfamnotes).level = 2
                            famnotes(numfamnotes).tag = 168
                            famnotes(numfamnotes).data = "(" + selnote + ") " + Left(nt1, InStr(nt1, vbCr) - 1)
                            nt1 = Mid(nt1, InStr(nt1, vbCr))
                        Else
                            famnotes(numfamnotes).level = 2
                            famnotes(numfamnotes).tag = 168
                            famnotes(numfamnotes).data = "(" + selnote + ") " + nt1
                            nt1 = ""
                        End If
                    Loop
                    'en alle overige data wegsmijten
                Else
                    'alle data overzetten een rootnote opstellen
                    recsout(j).level = 1
                    recsout(j).tag = 163
                    j += 1

                    i += 1
                    Do While i <= recsin.GetUpperBound(0)
                        If recsin(i).level < 2 Then Exit Do


                        If recsin(i).tag = 168 Then
                            numfamnotes += 1
                            famnotes(numfamnotes).level = recsin(i).level
                            famnotes(numfamnotes).tag = recsin(i).tag
                            famnotes(numfamnotes).data = "(" + selnote + ") " + recsin(i).data
                        ElseIf recsin(i).tag = 161 Then
                            recsout(j).level = 1
                            recsout(j).tag = 163
                            j += 1
                        Else
                            recnochange(i, j, recsin, recsout)
                        End If
                        i += 1
                    Loop
                End If

            ' Option 4 skips the event and its subrecords without output; any other value also
            ' writes nothing.
            Case 4
                i += 1
                Do Until i > recsin.GetUpperBound(0) Or recsin(i).level < 2
                    i += 1
                Loop
        End Select
        '//////////////////////////////////
        'eind beslisboom



        i = ii
        'volgende relevante recordkomen zoeken
        i += 1
        ' i is set back to the event, moved to the first later record at or above its level, and
        ' then stepped back one, so the main loop's increment reaches that record. Example: an
        ' event at 50 with subrecords 51 to 53 and a level-1 record at 54 leaves i at 53.
        Do Until i > recsin.GetUpperBound(0)
            If recsin(i).level <= recsin(ii).level Then Exit Do
            i += 1
        Loop

        'i is nu nog op het laatste record dat voor de marl is dus

        i -= 1

    End Sub

    ''' <summary>
    ''' Banns are converted by the licence routine with ismarb True, which selects datanote1 and the
    ''' banns option.
    ''' </summary>
    Private Sub proc_fammarb_oed(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        'conversie van de bans marriages

        proc_fammarl_oed(i, j, recsin, recsout, True)


    End Sub

    ''' <summary>
    ''' Normalizes the MARR TYPE value in the same way as proc_famtype and writes it with the
    ''' input's level and tag. It also sets typset to 0, so proc_endfam does not insert a second
    ''' type record.
    ''' </summary>
    Private Sub proc_fammarrtype(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        typset = 0
        marrtype = recsin(i).data
        Dim left6 As String = Left(marrtype.ToUpper, 6)
        If left6 = "LIVING" Then
            marrtype = "Partners"
        ElseIf left6 = "NON MA" Or left6 = "NON-MA" Or left6 = "NONMAR" Or left6 = "EXTRA" Or left6 = "EXTRA-" Or left6 = "EXTRAM" Then
            marrtype = "UNKNOWN"
        End If

        recsout(j).level = recsin(i).level
        recsout(j).tag = recsin(i).tag
        recsout(j).data = marrtype
        j += 1
    End Sub

    ''' <summary>
    ''' Converts a source or citation at record i. All deeper records are read by tag number into
    ''' single values, a list of notes and a running tag 209 text. The source record is copied, and
    ''' the tag 211, 201, 100, 209 and 184 values and the notes are written one level below it. The
    ''' remaining values are joined into one extra note starting with gedouttext(73), and i ends on
    ''' the last consumed record.
    ''' </summary>
    Private Sub proc_sour(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        'proc_sour is op zich conversieproc


        Dim date1, plce, repo, repi As String
        Dim sbtt As String = ""
        Dim sckk As String = ""
        Dim auth As String = ""
        Dim publ As String = ""
        Dim publ3 As String = ""
        Dim asle As String = ""
        Dim note(150) As String
        Dim soed, calnumb, median, shelf As String
        date1 = ""
        repo = ""
        plce = ""
        repi = ""
        soed = ""
        calnumb = ""
        median = ""
        shelf = ""

        Dim countnotes As Integer
        Dim recindex As Integer
        ' The block ends at the first record at or above the source's level; if it runs to the
        ' end, the For leaves recindex one past the upper bound. Deeper records are matched by tag
        ' only, whatever their level.
        For recindex = i + 1 To recsin.GetUpperBound(0)
            If recsin(recindex).level <= recsin(i).level Then Exit For
            Select Case recsin(recindex).tag
                Case 209
                    ' Several tag 209 records are joined, each after a space: "A" and "B" give " A
                    ' B".
                    publ3 = publ3 & " " & recsin(recindex).data
                Case 125
                    procdate(recsin(recindex).data)
                    date1 = recsin(recindex).data
                Case 180
                    plce = recsin(recindex).data
                Case 186
                    publ = recsin(recindex).data
                Case 190
                    asle = recsin(recindex).data
                Case 201
                    repi = recsin(recindex).data
                Case 168
                    ' note holds entries from 1 upwards in input order.
                    countnotes += 1
                    note(countnotes) = recsin(recindex).data
                Case 105
                    auth = recsin(recindex).data
                Case 154
                    repo = recsin(recindex).data

                Case 175 : sckk = recsin(recindex).data
                Case 155 : sbtt = recsin(recindex).data
                Case 166 : shelf = recsin(recindex).data
                Case 211 : soed = recsin(recindex).data
                Case 184 : calnumb = recsin(recindex).data
                Case 100 : median = recsin(recindex).data
                Case Else
            End Select
        Next

        ' The source record itself is copied with its level, tag and data.
        recsout(j) = recsin(i)
        j += 1

        'here is the place and space to insert all fields common in empty level 1-records

        If soed <> "" Then
            recsout(j).level = recsin(i).level + 1
            recsout(j).tag = 211
            recsout(j).data = soed
            j += 1
        End If
        If repi <> "" Then
            recsout(j).level = recsin(i).level + 1
            recsout(j).tag = 201
            recsout(j).data = repi
            j += 1
        End If
        If median <> "" Then
            recsout(j).level = recsin(i).level + 1
            recsout(j).tag = 100
            recsout(j).data = median
            j += 1
        End If

        If publ3 <> "" Then
            recsout(j).level = recsin(i).level + 1
            recsout(j).tag = 209
            recsout(j).data = publ3
            j += 1
        End If
        If calnumb <> "" Then
            recsout(j).level = recsin(i).level + 1
            recsout(j).tag = 184
            recsout(j).data = calnumb
            j += 1
        End If

        If countnotes > 0 Then
            For ii = 1 To countnotes
                recsout(j).level = recsin(i).level + 1
                recsout(j).tag = 168
                recsout(j).data = note(ii)
                j += 1
            Next
        End If
        ' publ3 is reused for the summary note; its tag 209 text has already been written above.
        publ3 = gedouttext(73)

        If shelf <> "" Then publ3 += varinlitteral(gedouttext(74), shelf)
        If auth <> "" Then publ3 += varinlitteral(gedouttext(75), auth)
        If date1 <> "" Then publ3 += varinlitteral(gedouttext(76), date1)
        If plce <> "" Then publ3 += varinlitteral(gedouttext(77), plce)
        If asle <> "" Then publ3 += varinlitteral(gedouttext(78), asle)
        If repo <> "" Then publ3 += varinlitteral(gedouttext(79), repo)
        If sbtt <> "" Then publ3 += varinlitteral(gedouttext(80), sbtt)
        If sckk <> "" Then publ3 += varinlitteral(gedouttext(80), sckk)

        ' The note is written only when at least one value was added to gedouttext(73). The Mid
        ' statement replaces the last two characters with ". ".
        If publ3 <> gedouttext(73) Then
            'change last charcter to a dot
            Mid(publ3, Len(publ3) - 1, 2) = ". "

            recsout(j).level = recsin(i).level + 1
            recsout(j).tag = 168
            recsout(j).data = publ3
            j += 1
        End If

        ' recindex is the first record outside the block, so the main loop's increment lands on
        ' it.
        i = recindex - 1
    End Sub


    ''' <summary>
    ''' Turns a residence into level-1 notes of the individual: one address line, a source line, and
    ''' one line per note. The values come from the data set's refsrecs when the record's data is a
    ''' positive number, and otherwise from the level-2 and deeper records that follow in recsin. i
    ''' is not moved.
    ''' </summary>
    Private Sub proc_indiresi(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        'sub voor procesing van adres van individu

        Dim sour As String = ""
        Dim rtin As Integer
        Dim ptr, post, addr1, addr2, phon, stae, cont, date1 As String
        ptr = ""
        cont = ""
        addr1 = ""
        addr2 = ""
        post = ""
        phon = ""
        Dim note As Integer = 0
        Dim noot(250) As String
        stae = ""
        date1 = ""
        Dim reft(25) As gedcomrec

        Try

            ' Numeric data is taken as a reference number for refsrecs. Val gives 0 for
            ' non-numeric text, and the subrecords are then gathered from recsin instead.
            rtin = CInt(Val(recsin(i).data))
        Catch
            rtin = 0
        End Try
        ' refsrecs of gsets.dc(dsn) is called with the number, True and dialect_out, and its
        ' records are read below.
        If rtin > 0 Then
            reft = gsets.dc(dsn).refsrecs(rtin, True, dialect_out)
        Else
            'missende referenties lijn voor lijn opduiken
            rtin = 0
            ' Copies the following records while they are level 2 or deeper. rtin is raised before
            ' each test, so it ends one past the last copied entry, and ReDim Preserve keeps
            ' entries 1 to rtin - 1. Example: subrecords at i + 1 and i + 2 with a level-1 record
            ' at i + 3 leave reft(1 to 2).
            Do While i + rtin < recsin.GetUpperBound(0)
                rtin += 1
                If recsin(i + rtin).level < 2 Then Exit Do
                reft(rtin) = recsin(i + rtin)

            Loop
            ReDim Preserve reft(rtin - 1)


        End If

        ' Values are picked by tag number, and a later record with the same tag replaces an
        ' earlier one; notes are the exception and are listed instead.
        For rtin = 1 To reft.GetUpperBound(0)
            If reft(rtin).level < 2 Then Exit For
            Select Case reft(rtin).tag
                Case 119 'adrs
                    addr1 = reft(rtin).data
                Case 112 'adrs cont
                    addr2 = reft(rtin).data
                Case 123 'post addr
                    post = reft(rtin).data
                Case 201 'repi info
                    sour = reft(rtin).data
                Case 168 'note
                    note = note + 1
                    noot(note) = reft(rtin).data
                Case 125 'date
                    procdate(reft(rtin).data)
                    date1 = reft(rtin).data
                Case 180 'plac
                    stae = reft(rtin).data
                Case 178 'ctry
                    cont = reft(rtin).data
                Case 181 'phon
                    phon = reft(rtin).data
                Case 94 ' adrs
                    ptr = reft(rtin).data
            End Select
        Next

        'compose data in tekst
        If ptr <> "" Or phon <> "" Or addr1 <> "" Or addr2 <> "" Or post <> "" Or stae <> "" Or cont <> "" Or date1 <> "" Then
            recsout(j).level = 1
            recsout(j).tag = 168
            recsout(j).data = "Adres: " + ptr
        End If
        ' Each append below needs a value that also passes the test above, so the appends only run
        ' on a line that has been started.
        If addr1 <> "" Then recsout(j).data += " " + addr1
        If phon <> "" Then recsout(j).data += " " + phon
        If addr2 <> "" Then
            recsout(j).data += " " + addr2
        ElseIf stae <> "" Then
            recsout(j).data += " " + stae
        End If
        If post <> "" Then recsout(j).data += " " + post
        If cont <> "" Then recsout(j).data += " " + cont

        If date1 <> "" Then recsout(j).data += " (" + date1 + ")"


        ' Only a written address line is passed; a residence with none leaves slot j blank.
        If recsout(j).level = 1 Then j = j + 1

        ' A source gives a separate level-1 note built from gedouttext(72), gedouttext(87) and the
        ' source.
        If sour <> "" Then
            recsout(j).level = 1
            recsout(j).tag = 168
            recsout(j).data = upfirst(gedouttext(72)) + " " + gedouttext(87) + ": " + sour
            j = j + 1
        End If


        ' Each gathered note becomes its own level-1 note, with gedouttext(87) in brackets in
        ' front.
        If note > 0 Then
            For rtin = 1 To note
                recsout(j).level = 1
                recsout(j).tag = 168
                recsout(j).data = "(" + gedouttext(87) + ") " + noot(rtin)

                j = j + 1
            Next

        End If
    End Sub

    Private Sub procdate(ByRef record As String)
    End Sub

    ''' <summary>
    ''' Each date wrapper copies record i to slot j, passes the copy's data to procdate by
    ''' reference, and advances j; i is left for the main loop.
    ''' </summary>
    Private Sub proc_divdate(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j) = recsin(i)
        procdate(recsout(j).data)
        j = j + 1
    End Sub

    Private Sub proc_marrdate(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j) = recsin(i)
        procdate(recsout(j).data)
        j = j + 1
    End Sub

    Private Sub proc_birtdate(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j) = recsin(i)
        procdate(recsout(j).data)
        j = j + 1
    End Sub

    Private Sub proc_chrdate(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j) = recsin(i)
        procdate(recsout(j).data)
        j = j + 1
    End Sub

    Private Sub proc_buridate(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j) = recsin(i)
        procdate(recsout(j).data)
        j = j + 1
    End Sub

    Private Sub proc_deatdate(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j) = recsin(i)
        procdate(recsout(j).data)
        j = j + 1
    End Sub

    Private Sub proc_cremdate(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j) = recsin(i)
        procdate(recsout(j).data)
        j = j + 1
    End Sub

    Private Sub proc_indiadopdate(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j) = recsin(i)
        procdate(recsout(j).data)
        j = j + 1
    End Sub

    Private Sub proc_evendate(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j) = recsin(i)
        procdate(recsout(j).data)
        j = j + 1
    End Sub

    Private Sub proc_occudate(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j) = recsin(i)
        procdate(recsout(j).data)
        j = j + 1
    End Sub

    Private Sub proc_residate(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j) = recsin(i)
        procdate(recsout(j).data)
        j = j + 1
    End Sub

    ''' <summary>
    ''' Nothing is written here. The divorce place becomes a level-2 note built by varinlitteral
    ''' from gedouttext(86), and proc_endfam places it after the marriage event.
    ''' </summary>
    Private Sub proc_divplac(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        numfamnotes += 1
        famnotes(numfamnotes).level = 2
        famnotes(numfamnotes).tag = 168
        famnotes(numfamnotes).data = varinlitteral(gedouttext(86), recsin(i).data)
    End Sub

    Private Sub proc_sourdate(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j) = recsin(i)
        procdate(recsout(j).data)
        j = j + 1
    End Sub

    ''' <summary>
    ''' Reads the four _oed options from the ini file fnameini. A missing entry falls back to 2, 2,
    ''' 3 and 2; Val turns non-numeric text into 0, so such an entry gives option 0.
    ''' </summary>
    Private Sub getinidata()
        Dim st As String

        st = gedini.getvalue("nomarroutprocopt_oed", fnameini)
        nomarroutprocopt_oed = If(st Is Nothing, 2, CInt(Val(st)))

        st = gedini.getvalue("chrrelioutprocopt_oed", fnameini)
        chrrelioutprocopt_oed = If(st Is Nothing, 2, CInt(Val(st)))

        st = gedini.getvalue("fammarloutprocopt_oed", fnameini)
        fammarloutprocopt_oed = If(st Is Nothing, 3, CInt(Val(st)))

        st = gedini.getvalue("fammarboutprocopt_oed", fnameini)
        fammarboutprocopt_oed = If(st Is Nothing, 2, CInt(Val(st)))

    End Sub

    ''' <summary>
    ''' An alias becomes a tag 168 record at the alias's level with gedouttext(88) in front; any
    ''' subrecords are left to the main loop.
    ''' </summary>
    Private Sub proc_alia(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        recsout(j).level = recsin(i).level
        recsout(j).tag = 168
        recsout(j).data = upfirst(gedouttext(88)) + " " + recsin(i).data
        j += 1

    End Sub

    ''' <summary>
    ''' Folds a religion record and its deeper records into one tag 168 record at the same level:
    ''' gedouttext(89) and the data first. Each deeper record then adds a comma and, for tag 201,
    ''' gedouttext(72) and the value; for tag 125, gedouttext(3) and the value; for tag 168, the
    ''' value alone; other tags are left out. Example: "RC" with a tag 125 "1900" gives text 89 + "
    ''' RC, " + text 3 + " 1900.".
    ''' </summary>
    Private Sub proc_reli(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = recsin(i).level
        recsout(j).tag = 168
        recsout(j).data = upfirst(gedouttext(89)) + " " + recsin(i).data
        Dim n As Integer = 1
        Do Until (i + n) > recsin.GetUpperBound(0)
            If recsin(i + n).level <= recsin(i).level Then Exit Do
            Select Case recsin(i + n).tag
                Case 201
                    recsout(j).data = recsout(j).data + ", " + gedouttext(72) + ": " + recsin(i + n).data
                Case 125
                    recsout(j).data = recsout(j).data + ", " + gedouttext(3) + " " + recsin(i + n).data
                Case 168
                    recsout(j).data = recsout(j).data + ", " + recsin(i + n).data
            End Select
            n = n + 1
        Loop
        recsout(j).data = recsout(j).data + "."
        ' n stops at the first record outside the block, so i ends on the last consumed record and
        ' the main loop continues from the next one.
        i = (i + n) - 1
        j = j + 1

    End Sub


End Module
