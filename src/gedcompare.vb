' Holds the program's shared vocabulary and global state. The first module defines default option
' values, error texts, the GEDCOM tag enumeration and small value types, chiefly gedcomrec (one
' parsed line: level, tag code, data) and two list-like structures. stringarray keeps its entries
' in one newline-delimited string, and int32array keeps them in an array that leaves index 0
' unused. The second module is a set of public mutable fields: option settings with their prompt
' texts, record arrays, counters, file names and file numbers, and shared helper objects. Any code
' in the project can read and change these fields, so their values depend on what ran before.
Option Strict Off
Option Explicit On
Imports System.IO
Public Module commonconstandstrucs
    ''' <summary>
    ''' Constants ending in _def pair by name with option fields in cDeclares, but they are not
    ''' those fields' initial values. For example, newfams starts at -1 while newfams_def is 1, and
    ''' taalnaam starts as "English" while taalnaam_def is "Nederlands".
    ''' </summary>
    Public Const procopt_repair_def As Integer = 2
    Public Const newfams_def As Integer = 1
    Public Const procopt_useaddition_def As Integer = 2
    Public Const procopt_completefams_def As Integer = 1
    Public Const procopt_gendest_def As String = "MELVILIN"
    Public Const procopt_numpregens_def As Integer = 8
    Public Const procopt_numchilcouple_def As Integer = 8
    Public Const procopt_multiplepartners_def As Boolean = True
    Public Const patrprocopt_hzd_def As Integer = 1
    Public Const numsignsource_hzd_def As Integer = 2
    Public Const addrprocopt_hzd_def As Integer = 3
    Public Const founprocopt_hzd_def As Integer = 2
    Public Const procopt_automatic_merge_def As Integer = -1
    Public Const origprocopt_hzd_def As Integer = 4
    Public Const witnprocopt_hzd_def As Integer = 2
    Public Const agncprocopt_hzd_def As Integer = 1
    Public Const sourroleprocopt_hzd_def As Integer = 1
    Public Const procnameprocopt_hzd_def As Integer = 1
    Public Const sournoteprocopt_hzd_def As Integer = 3
    Public Const typelivingprocopt_hzd_def As Integer = 2
    Public Const datenoteprocopt_prg_def As Integer = 1
    Public Const fammarloutprocopt_prg_def As Integer = 3
    Public Const fammarboutprocopt_prg_def As Integer = 2
    Public Const chrrelioutprocopt_prg_def As Integer = 2
    Public Const nomarroutprocopt_prg_def As Integer = 2
    Public Const multimedpathprocopt_prg_def As Integer = 1
    Public Const multimedpathname_prg_def As String = "materiaal\"
    Public Const fammarloutprocopt_ald_def As Integer = 3
    Public Const fammarboutprocopt_ald_def As Integer = 2
    Public Const chrrelioutprocopt_ald_def As Integer = 2
    Public Const addsourcefacts_ald_def As Integer = 2
    Public Const nomarroutprocopt_ald_def As Integer = 2
    Public Const melvilindatecommentprocopt_ald_def As Integer = 2
    Public Const multimedtooutput_def As Integer = 2
    Public Const multimedpathprocopt_ald_def As Integer = 1
    Public Const addnoteitemreference_ald_def As Integer = 1
    Public Const sourceformatprocopt_ald_def As Integer = 2
    Public Const multimedpathname_ald_def As String = "materiaal\"
    Public Const procoptsourseqnum_gdw_def As Integer = 1
    Public Const fammarloutprocopt_oed_def As Integer = 3
    Public Const fammarboutprocopt_oed_def As Integer = 2
    Public Const chrrelioutprocopt_oed_def As Integer = 2
    Public Const nomarroutprocopt_oed_def As Integer = 2
    Public Const fammarloutprocopt_pgv_def As Integer = 3
    Public Const fammarboutprocopt_pgv_def As Integer = 2
    Public Const chrrelioutprocopt_pgv_def As Integer = 2
    Public Const nomarroutprocopt_pgv_def As Integer = 2
    Public Const version_pgv_def As Integer = 1
    Public Const filterlevel_def As Byte = 5
    Public Const procopt_filterliving_def As Boolean = False
    Public Const procopt_filterborn_def As Boolean = True
    Public Const procopt_filterdead_def As Boolean = True
    Public Const procopt_filterundead_def As Boolean = False
    Public Const procopt_filtermarrdate_def As Boolean = True
    Public Const procopt_filterlastname_def As Boolean = False
    Public Const procopt_commonsource_def As Integer = 1
    Public Const applid As String = "GEDCOMpare"
    Public Const version As String = "GEDCOMpare 7.6"
    Public Const procopt_yearsbeforeassumeddead_def As Integer = 120
    Public Const procopt_yearsafterbirthunseen_def As Integer = 100
    Public Const procopt_yearsaftermarrunseen_def As Integer = 75
    Public Const procopt_yearsafterdeadunseen_def As Integer = 50
    Public Const taalnaam_def As String = "Nederlands"
    Public Const progenddate As Date = #1/1/2007#
    ''' <summary>
    ''' Indexed by gds_err values: element 0 is empty so that fileerr (1) selects the readfromfile
    ''' message, fileopenerr (2) "File open error", and so on up to fileseqerror (4). A new gds_err
    ''' member needs a matching text appended here at the same index.
    ''' </summary>
    Public gds_errtext() As String = {"", "Unexpected error in routine readfromfile." + vbCr + vbCr, "File open error", "File type unknown", "Unexpected line in input file"}
    ''' <summary>
    ''' A set of strings packed into one string, each entry followed by vbNewLine, with
    ''' valuesgetupperbound counting the entries. A default instance has values = Nothing and count
    ''' 0, and add and contains both handle that state.
    ''' </summary>
    Public Structure stringarray
        Public values As String
        Public valuesgetupperbound As Integer
        Public Sub reset()
            values = ""
            valuesgetupperbound = 0
        End Sub
        ''' <summary>
        ''' Returns the num-th entry (1-based), or Nothing when num exceeds the count. It has no
        ''' declared type, so under Option Strict Off it returns Object.
        ''' </summary>
        Public Function getvalues(ByVal num As Integer)
            If num > valuesgetupperbound Then Return Nothing
            ' Drops a leading line break so that the first entry starts at position 1, which the
            ' position walk below assumes.
            If InStr(values, vbNewLine) = 1 Then values = Mid(values, 3)
            Dim i As Integer
            Dim at, from As Integer
            Try
                from = 1
                at = 0
                ' Each pass moves from just past the next vbNewLine (InStr position plus 1 for the
                ' two-character separator), leaving at on the start of the current entry. Trace
                ' for values "a" & vbNewLine & "bb" & vbNewLine with num 2: pass 1 gives at 1,
                ' from 1+2+1=4; pass 2 gives at 4, from 4+3+1=8.
                For i = 1 To num
                    at = from
                    from = from + InStr(Mid(values, from), vbNewLine) + 1
                Next i
            Catch ex As Exception
                Return Nothing
            End Try
            ' Length is from-at-2 because from is past the two separator characters. In the trace
            ' above Mid(values, 4, 2) returns "bb".
            Return Mid(values, at, from - at - 2)
        End Function
        ''' <summary>
        ''' Ignores empty input. The duplicate test is a substring search over the whole packed
        ''' string, so a value contained in an existing entry is also not added. For example, with
        ''' "Anna" stored, add("Ann") leaves values and the count unchanged.
        ''' </summary>
        Public Sub add(ByVal waarde As Object)
            If waarde = "" Then ' waarde nothing
                Exit Sub
            End If
            ' The entry and the counter are updated together on one line, which keeps
            ' valuesgetupperbound equal to the number of separators in values.
            If InStr(values, waarde) <= 0 Then values = values + (waarde + vbNewLine) : valuesgetupperbound = valuesgetupperbound + 1
        End Sub
        ''' <summary>
        ''' Returns True for a Nothing argument, so a missing value counts as matched, and False
        ''' while the set is still empty.
        ''' </summary>
        Public Function contains(ByVal lookfor As String) As Boolean
            If lookfor Is Nothing Then Return True
            If values Is Nothing Then Return False
            ' Trailing "*", "@" and "?" are stripped and the remainder is searched as a substring
            ' of all stored entries. So "Jan*" is found when "Janssen" is stored, and a match may
            ' also cross an entry boundary.
            If InStr(values, lookfor.TrimEnd("*", "@", "?")) > 0 Then
                Return True
            Else
                Return False
            End If
        End Function
    End Structure
    ''' <summary>
    ''' Integer list that keeps element 0 as an unused slot. Real values live at indices 1 through
    ''' GetUpperBound(0), and contains scans only that range.
    ''' </summary>
    Public Structure int32array
        Public values() As Integer
        ''' <summary>
        ''' Leaves one unused slot at index 0, so the next add stores at index 1.
        ''' </summary>
        Public Sub reset()
            ReDim values(0)
        End Sub
        ''' <summary>
        ''' Grows the array by one and stores at the new last index. On a never-initialised
        ''' instance, GetUpperBound throws on Nothing and the Catch allocates values(1) instead, so
        ''' the first value still lands at index 1. For example, add(5) then add(7) gives
        ''' values(1)=5 and values(2)=7.
        ''' </summary>
        Public Sub add(ByVal waarde As Object)
            Try
                ReDim Preserve values(values.GetUpperBound(0) + 1)
            Catch ex As Exception
                ReDim values(1)
            End Try
            values(values.GetUpperBound(0)) = waarde
        End Sub
        ''' <summary>
        ''' The parameter is a String compared with Integer elements, which Option Strict Off allows
        ''' by converting at the comparison.
        ''' </summary>
        Public Function contains(ByVal lookfor As String) As Boolean
            If values Is Nothing Then Return False
            Dim i As Integer
            For i = 1 To values.GetUpperBound(0)
                If values(i) = lookfor Then Return True
            Next i
            Return False
        End Function
    End Structure
    ''' <summary>
    ''' One GEDCOM line in parsed form. tag holds a gedtags value as a Byte, and level is the GEDCOM
    ''' level number.
    ''' </summary>
    Public Structure gedcomrec
        Public level As Byte
        Public tag As Byte
        Public data As String
        ''' <summary>
        ''' Builds a display line indented five spaces per level. The tag text is the gedtags member
        ''' name without its first character, so TBIRT prints as BIRT and T_DATE as _DATE. The
        ''' getter also replaces a Nothing data with "".
        ''' </summary>
        Public ReadOnly Property toprintline() As String
            Get
                Dim i As Integer
                Dim s As String = ""
                If data Is Nothing Then data = ""
                For i = 1 To level
                    s = s & "     "
                Next i
                ' Level-0 lines put data before the tag, as in "0 @I1@ INDI", while deeper levels
                ' put the tag first, as in "1 BIRT". This mirrors GEDCOM's order for record
                ' headers with an xref.
                If level > 0 Then
                    s = s & level.ToString
                    s = s & " "
                    s = s & Mid(System.Enum.GetName(GetType(gedtags), tag), 2)
                    s = s & " "
                    s = s & data
                Else
                    s = s & level.ToString
                    s = s & " "
                    s = s & data
                    s = s & " "
                    s = s & Mid(System.Enum.GetName(GetType(gedtags), tag), 2)
                End If
                Return s
            End Get
        End Property
        ''' <summary>
        ''' Copies level, tag and data into a new gedcomrec and returns it as Object, leaving data
        ''' Nothing when the source data is Nothing.
        ''' </summary>
        Public Function clone()
            Dim cloneit As New gedcomrec
            cloneit.level = level
            cloneit.tag = tag
            If data IsNot Nothing Then cloneit.data = data.Clone
            Return cloneit
        End Function
    End Structure
    Public Structure blck
        Public element() As Boolean
    End Structure
    ''' <summary>
    ''' Values start at 1 and serve directly as indexes into gds_errtext.
    ''' </summary>
    Public Enum gds_err As Integer
        fileerr = 1
        fileopenerr = 2
        filetypeundefined = 3
        fileseqerror = 4
    End Enum
    Public Enum gds_ft As Integer
        gedcom = 1
        sjabout
    End Enum
    ''' <summary>
    ''' Byte-backed, so the ordinal position of each member is the code stored in gedcomrec.tag.
    ''' Inserting or reordering members shifts every later code and changes how stored tags print.
    ''' Member names carry one extra leading character that toprintline strips, so names beginning
    ''' with T_ print as underscore-prefixed tags.
    ''' </summary>
    Public Enum gedtags As Byte
        ''' <summary>
        ''' Explicitly 0, so every following member counts up by one from here in declaration order.
        ''' </summary>
        T_weggooien = 0
        T_LENGTH
        T_WEIGHT
        T_NOPARTNER
        T_SORTCHILD
        TASSO
        TRELA
        TQUAL
        T_INQUBIRT
        T_INQURELA
        T_INQUCHIL
        T_INQUDEAT
        T_INQUVAR1
        T_INQUVAR2
        T_INQUVAR3
        T_INQUVAR1CAT
        T_INQUVAR2CAT
        T_INQUVAR3CAT
        T_HIDENOTE
        T_PRIVATE
        T_NOCHECK
        T_BOLD
        T_ITALIC
        T_UNDERLINE
        T_COLOR
        T_NOCOLOR
        T_REFERENCE
        T_QUAY
        TPRED
        TSOCF
        T_EMAI
        T_PHON
        T_WWW
        T_STAT
        T_PP_EXCLUDE
        T_URL
        T_EVENT_DEFN
        T_SEN1
        T_SEN2
        T_SEN3
        T_SEN4
        T_SEN5
        T_SEN6
        T_SEN7
        T_SEN8
        T_OVL
        T_DATE_TYPE
        T_PLACE_TYPE
        T_DESC_FLAG
        T_CONF_FLAG
        T_COPR
        T_ADPN
        TADR2
        T_AKAN
        T_MELVILIN_NOREL
        T_MELVILIN_TBS
        T_MELVILIN_TIME
        T_MELVILIN_VRM
        T_ALIA
        T_ALIV
        T_ALIVE
        T_CAT
        T_CDATE
        T_CHUR
        T_COML
        T_COMM
        T_CREM
        T_DATE
        T_EMAIL
        T_END
        T_FOUN
        T_FREL
        T_LEGI
        T_LIV
        T_LOCL
        T_MARI
        T_MDCL
        T_MEDI
        T_MREL
        T_NAME
        T_ORDI
        T_ORIG
        T_PATR
        T_PRIM
        T_SCBK
        T_SENS
        T_STRT
        T_TITL
        T_TITL2
        T_TITL3
        T_TYPE
        T_UID
        T_WITN
        TABBR
        TADDR
        TADOP
        TADR1
        TAFN
        TAGNC
        TALIA
        TAUTH
        TBAPM
        TBAPL
        TBIRT
        TBURI
        TCALN
        TCAUS
        TCHAN
        TCHAR
        TCHIL
        TCHR
        TCENS
        TCITY
        TCLAS
        TCLAW
        TCODE
        TCOMM
        TCONC
        TCONF
        TCONT
        TCORP
        TCREM
        TCSTA
        TCTRY
        TDATA
        TDATE
        TDEAT
        TDESC
        TDEST
        TDIV
        TDIVF
        TDPRT
        TDSCR
        TEDUC
        TEDTN
        TENGA
        TEMIG
        TIMMI
        TEMAIL
        TEMAL
        TENDL
        TEVEN
        TFAM
        TFAMC
        TFAMS
        TFAMT
        TFILE
        TFCOM
        TFORM
        TGEDC
        TGIVN
        THEAD
        THUSB
        TINDI
        TITEM
        TKIND
        TLANG
        TLATI
        TLOCA
        TLONG
        TMAP
        TMARB
        TMARC
        TMARL
        TMARR
        TMEDI
        TNAME
        TNICK
        TNOTE
        TNPFX
        TNSFX
        TPERI
        TOBJE
        TOCCU
        TORDI
        TPAGE
        TPATR
        TPEDI
        TPHON
        TPHOTO
        TPLAC
        TPOST
        TPROP
        TPRTY
        TPUBL
        TQUAY
        TREFN
        TREGI
        TREGS
        TRELI
        TREPO
        TRETI
        TRESI
        TRESN
        TRFN
        TRIN
        TROLE
        TSCHEMA
        TSEX
        TSLGC
        TSLGS
        TSOUR
        TSTAE
        TSTAT
        TSUBJ
        TSUBM
        TSUBN
        TSURN
        TTEMP
        TTEXT
        TTIME
        TTITL
        TTRLR
        TTYPE
        TURL
        TVERS
        TWIFE
        TWITN
        TZIP
        TMILI
        TCONL
        T_SCHEMASOLVE
        TSPFX
        TLANC
        TCOMA
        TSITE
        T_RELA
        TNODE
        TSNOT
        TREPL
        TNCHI
    End Enum
    Public Structure insert
        Public personid As Integer
        Public numrecs As Integer
        Public recordtoinsert As gedcomrec()
    End Structure
    Public Structure loopitms
        Public text As String
        Public famnum As Integer
        Public chilnum As Integer
        Public chilrecnum As Integer
        Public famcrecnum As Integer
    End Structure
    Public Structure mergeresults
        Public type As String
        Public textbefore As String
        Public idafter As String
        Public items1() As reportitems
        Public items2() As reportitems
    End Structure
    Public Structure modrecs
        Public name As String
        Public litterals() As String
    End Structure
    Public Structure reportitems
        Public type As String
        Public data() As String
        Public level() As Integer
    End Structure
    ''' <summary>
    ''' No explicit values, so members number from ignore = 0 to restart = 5.
    ''' </summary>
    Public Enum screenresult As Integer
        ignore
        yes
        abort
        retry
        f4
        restart
    End Enum
End Module
''' <summary>
''' Global mutable state shared across the program. Each name_question / name_options pair holds the
''' prompt and the choices for the option field of the same name further down.
''' </summary>
Friend Module cDeclares
    Public procopt_commonsource_question As String
    Public procopt_commonsource_options() As String
    Public procopt_hiddenrefs_question As String
    Public procopt_hiddenrefs_options() As String
    Public concnoblank_question As String
    Public concnoblank_options() As String
    Public procopt_completefams_question As String
    Public procopt_completefams_options() As String
    Public idtorin_question As String
    Public idtorin_options() As String
    Public procoptsourseqnum_gdw_question As String
    Public procoptsourseqnum_gdw_options() As String
    Public optset_options() As String
    Public procnameprocopt_hzd_question As String
    Public numsignsource_hzd_question As String
    Public numsignsource_hzd_options() As String
    Public typelivingprocopt_hzd_question As String
    Public typelivingprocopt_hzd_options() As String
    Public addrprocopt_hzd_question As String
    Public addrprocopt_hzd_options() As String
    Public patrprocopt_hzd_question As String
    Public patrprocopt_hzd_options() As String
    Public witnprocopt_hzd_question As String
    Public witnprocopt_hzd_options() As String
    Public sourroleprocopt_hzd_question As String
    Public sourroleprocopt_hzd_options() As String
    Public sournoteprocopt_hzd_question As String
    Public sournoteprocopt_hzd_options() As String
    Public agncprocopt_hzd_question As String
    Public agncprocopt_hzd_options() As String
    Public procopt_automatic_merge_question As String
    Public procopt_automatic_merge_options() As String
    Public founprocopt_hzd_question As String
    Public founprocopt_hzd_options() As String
    Public origprocopt_hzd_question As String
    Public origprocopt_hzd_options() As String
    Public multimedtooutput_question As String
    Public multimedtooutput_options() As String
    Public newfams_question As String
    Public newfams_options() As String
    Public nomarroutprocopt_oed_question As String
    Public nomarroutprocopt_oed_options() As String
    Public fammarboutprocopt_oed_question As String
    Public fammarboutprocopt_oed_options() As String
    Public fammarloutprocopt_oed_question As String
    Public fammarloutprocopt_oed_options() As String
    Public nomarroutprocopt_pgv_question As String
    Public nomarroutprocopt_pgv_options() As String
    Public fammarboutprocopt_pgv_question As String
    Public fammarboutprocopt_pgv_options() As String
    Public fammarloutprocopt_pgv_question As String
    Public fammarloutprocopt_pgv_options() As String
    Public melvilindatecommentprocopt_ald_question As String
    Public melvilindatecommentprocopt_ald_options() As String
    Public nomarroutprocopt_ald_question As String
    Public nomarroutprocopt_ald_options() As String
    Public addsourcefacts_ald_question As String
    Public addsourcefacts_ald_options() As String
    Public fammarboutprocopt_ald_question As String
    Public fammarboutprocopt_ald_options() As String
    Public fammarloutprocopt_ald_question As String
    Public fammarloutprocopt_ald_options() As String
    Public chrrelioutprocopt_ald_question As String
    Public chrrelioutprocopt_ald_options() As String
    Public multimedpathprocopt_ald_question As String
    Public multimedpathprocopt_ald_options() As String
    Public multimedpathname_ald_question As Object
    Public addnoteitemreference_ald_question As String
    Public addnoteitemreference_ald_options() As String
    Public procnameprocopt_hzd_options() As String
    Public datenoteprocopt_prg_question As String
    Public datenoteprocopt_prg_options() As String
    Public nomarroutprocopt_prg_question As String
    Public nomarroutprocopt_prg_options() As String
    Public fammarboutprocopt_prg_question As Object
    Public fammarboutprocopt_prg_options() As String
    Public fammarloutprocopt_prg_question As String
    Public fammarloutprocopt_prg_options() As String
    ''' <summary>
    ''' Counts entries used in mergeintmedresults, which is declared below with indexes 0 to 100.
    ''' </summary>
    Public mergeintmedresultscounter As Integer
    Public comprec1() As gedcomrec
    Public comprec2() As gedcomrec
    Public recsin2() As gedcomrec
    Public tekstregels As String
    Public maxpersnummer As Integer
    Public maxfamsnummer As Integer
    Public maxrefsnummer As Integer
    ''' <summary>
    ''' Both are stringarray sets. A contains lookup on them matches substrings, not whole entries.
    ''' </summary>
    Public verbodenvoornamen As stringarray
    Public verbodennamen As stringarray
    Public gedouttext() As String
    Public changedthiscan As Boolean
    Public concnoblank As Integer
    Public conv_procopt As Integer
    ''' <summary>
    ''' Declared without a type, so under Option Strict Off it is an Object field.
    ''' </summary>
    Public defaultlogscreen
    Public dialect_out As String
    Public commondsn As Integer
    Public commondsntoread As Integer
    Public commondsntowrite As Integer
    Public filterlevel As Integer
    Public lastnamefilter() As String
    Public lm() As String
    Public locationnow As Point
    Public loopitems() As loopitms
    Public longa() As gedcomrec
    Public longb() As gedcomrec
    Public maxyearrange As Integer
    Public menuopt_procopt_privfilter As Boolean
    Public modules() As modrecs
    Public optsetin As Integer
    Public optsetout As Integer
    ''' <summary>
    ''' p1act and p2act are both Strings. The As clause applies to every name in the declaration.
    ''' </summary>
    Public p1act, p2act As String
    Public perc_equalvalue As Integer
    Public preparedinserts() As insert
    Public procopt_commonsource_text As String
    Public procopt_writefile As Boolean
    Public recseta() As gedcomrec
    Public recsetb() As gedcomrec
    Public report_level As String
    Public reportfile As StreamWriter
    Public screenres As Integer
    Public shorta() As gedcomrec
    Public shortb() As gedcomrec
    Public sizenow As Size
    Public skipchecks As Boolean
    ''' <summary>
    ''' All six counters are Integer through the shared As clause.
    ''' </summary>
    Public cpv, crv, cov, conu, cpn, crn As Integer
        'conu = aantal niet uit te voeren conversies
        'cpn = aantal te verwerken personen
        'crn = aantal te verwerken relaties
        'cpv = aantal verschillende niet in te voeren persoonsitems
        'crv = aantal verschillende niet in te voeren relatie-items
    Public compstat1() As Integer
    Public compstat2() As Integer
    Public TimeStr As String = ""
    Public tempfile As String = ""
    ''' <summary>
    ''' Declares 101 preallocated mergeresults slots, indexes 0 to 100.
    ''' </summary>
    Public mergeintmedresults(100) As mergeresults
    Public mergenestinglevel As Integer = 0
    Public numchanges As Integer = 0
    Public double_id_header_set As Boolean = False
    Public tagmetrules As String = ""
    Public sortConditionp As String = ""
    Public stopproces As Boolean = False
    'conversieopties
    Public achtbits As Boolean = False
    Public activatelanact As Boolean = False
    Public addnoteitemreference_ald As Integer = 1
    Public procnameprocopt_hzd As Integer = 1
    Public addrprocopt_hzd As Integer = 3
    Public addsourcefacts_ald As Integer = 2
    Public agncprocopt_hzd As Integer = 2
    Public melvilindatecommentprocopt_ald As Integer = 2
    Public chrrelioutprocopt_ald As Integer = 2
    Public chrrelioutprocopt_oed As Integer = 2
    Public chrrelioutprocopt_pgv As Integer = 2
    Public chrrelioutprocopt_prg As Integer = 2
    Public datenoteprocopt_prg As Integer = 1
    Public decdeat As Boolean = True
    ''' <summary>
    ''' All elements start False.
    ''' </summary>
    Public defskips() As Boolean = {False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False}
    ''' <summary>
    ''' These New fields are created by field initializers and shared by every user of the module,
    ''' not created per operation.
    ''' </summary>
    Public ds As New Duplicatesearch
    Public dupactive As Boolean = False
    Public dset As New Dataset1
    Public dupsssl As New mysisl
    ''' <summary>
    ''' Twenty-one flags, indexes 0 to 20, all False initially, as is commonskips below.
    ''' </summary>
    Public commonequls(20) As Boolean
    Public fammarboutprocopt_ald As Integer = 2
    Public fammarboutprocopt_oed As Integer = 2
    Public fammarboutprocopt_pgv As Integer = 2
    Public fammarboutprocopt_prg As Integer = 2
    Public fammarloutprocopt_ald As Integer = 3
    Public fammarloutprocopt_oed As Integer = 3
    Public fammarloutprocopt_pgv As Integer = 3
    Public fammarloutprocopt_prg As Integer = 3
    Public filename1 As String = ""
    Public filename2 As String = ""
    Public filenamekeuzes As String = ""
    Public filenamegedcomtaal As String = ""
    ''' <summary>
    ''' Starts non-empty, unlike the other file-name fields, which start as "".
    ''' </summary>
    Public filenamegedout As String = "$$"
    Public filenamelog As String = ""
    Public filenamerep As String = ""
    Public filenametaal As String = ""
    Public fnameini As String = "gedcompare.ini"
    ''' <summary>
    ''' Integer file numbers for the VB file I/O channels. Each value in this group differs from the
    ''' others, and lastfile is 99, so several files can be open at once without their numbers
    ''' clashing.
    ''' </summary>
    Public fnumconvertin As Integer = 7
    Public fnumconvertuit As Integer = 8
    Public fnumgedout As Integer = 5
    Public fnumgedouttemp As Integer = 9
    Public fnumini As Integer = 6
    Public fnumlog As Integer = 3
    Public fnumrep As Integer = 2
    ''' <summary>
    ''' Typed Object rather than Integer, with the same -1 as procopt_automatic_merge_def.
    ''' </summary>
    Public procopt_automatic_merge As Object = -1
    Public founprocopt_hzd As Integer = 2
    Public gedcomtaalfile As New class_ini
    Public gedini As New class_ini
    Public go As New writegedcomout
    Public idtorin As Integer = -1
    Public indiadded As Integer = 0
    Public inidir As String = ""
    Public lastfile As Integer = 99
    Public logfileopened As Boolean = False
    Public multimedpathname_ald As String = "materiaal\"
    Public multimedpathname_prg As String = "materiaal\"
    Public multimedpathprocopt_ald As Integer = 1
    Public multimedpathprocopt_prg As Integer = 1
    Public multimedtooutput As Integer = 2
    Public nesting As Integer = 0
    ''' <summary>
    ''' Starts at -1, a value different from newfams_def (1).
    ''' </summary>
    Public newfams As Integer = -1
    Public nomarroutprocopt_ald As Integer = 2
    Public nomarroutprocopt_oed As Integer = 2
    Public nomarroutprocopt_pgv As Integer = 2
    Public nomarroutprocopt_prg As Integer = 2
    ''' <summary>
    ''' Declared with a single element, index 0, so it already exists before the first use.
    ''' </summary>
    Public notetemp(0) As gedcomrec
    Public ntcnt As Integer = 0
    Public numsignsource_hzd As Integer = 1
    Public origprocopt_hzd As Integer = 2
    Public patrprocopt_hzd As Integer = 1
    Public prevdagdeel As Integer = 1
    Public prevjaardeel As Integer = 3
    Public prevmaanddeel As Integer = 2
    Public procopt_commonsource As Integer = 1
    Public procopt_completefams As Integer = 1
    Public procopt_enrich As Boolean = False
    Public procopt_filterborn As Boolean = False
    Public procopt_filterdead As Boolean = False
    Public procopt_filterlastname As Boolean = False
    Public procopt_filterliving As Boolean = False
    Public procopt_filtermarrdate As Boolean = False
    Public procopt_filterundead As Boolean = False
    Public procopt_hiddenrefs As Integer = 1
    Public procopt_multiplepartners As Boolean = True
    Public procopt_repair As Integer = 2
    Public procopt_useaddition As Integer = 2
    ''' <summary>
    ''' Starts at 120 while procopt_yearsafterbirthunseen_def is 100. Likewise
    ''' procopt_yearsaftermarrunseen starts at 50 against a default of 75.
    ''' </summary>
    Public procopt_yearsafterbirthunseen As Integer = 120
    Public procopt_yearsafterdeadunseen As Integer = 50
    Public procopt_yearsaftermarrunseen As Integer = 50
    Public procopt_yearsbeforeassumeddead As Integer = 120
    Public procoptsourseqnum_gdw As Integer = 1
    Public commonskips(20) As Boolean
    Public sourceformatprocopt_ald As Integer = 2
    Public sournoteprocopt_hzd As Integer = 2
    Public sourroleprocopt_hzd As Integer = 2
    Public statusdump As Boolean = False
    Public taalfile As New taalbest
    ''' <summary>
    ''' Starts as "English" even though taalnaam_def is "Nederlands".
    ''' </summary>
    Public taalnaam As String = "English"
    Public taalnaamgedcom As String = "English"
    Public typelivingprocopt_hzd As Integer = 2
    Public version_pgv As Integer = 1
    Public witnprocopt_hzd As Integer = 2
    Public pastinit As Boolean = False
    Public cstatus As String = "++"
    Public cproces As String = "++"
End Module
