' Holds one loaded GEDCOM dataset: person, family and reference record arrays with their counts,
' person search lists, an association table kept in dataset33, and the source file's name,
' encoding, dialect and destination, which are reached only through properties because filein is
' private. Callers read records through persrecs, famsrecs and refsrecs, which return copies. When
' lookforfilter is set and the record is marked filtered, the copy is cut down according to the
' global filterlevel. The "filled" variants splice in reference records where a line's data is an
' @...@ pointer. Several readers leave their output in the shared persresultrecs, famsresultrecs
' or refsresultrecs fields, so the next such call replaces it. New must run before use because it
' creates the search lists and filein.
Partial Public Structure gedcomset
   ''' <summary>
   ''' Holds asstable, the only table assoadd, assosetfieldto and assoget work on.
   ''' </summary>
   Public dataset33 As Dataset3
   Public initiated As String
   Public relationsnamesfreqlistlastused As Integer
   Public famsl_search As mysssl
   Public numpatlastpoinchack As Integer
   Public numfatlastpoinchack As Integer
   Public numratlastpoinchack As Integer
   ''' <summary>
   ''' These ids back the pers1/pers2, fams1/fams2 and refs1/refs2 properties, which turn them back
   ''' into array positions on every read.
   ''' </summary>
   Public pers1id As String
   Public pers2id As String
   Public fams1id As String
   Public fams2id As String
   Public refs1id As String
   Public refs2id As String
   Public famsids() As String
   Public persids() As String
   Public refsids() As String
   Public husbids() As String
   Public wifeids() As String
   Public fnummers() As Long
   Public pnummers() As Long
   Public rnummers() As Long
   Public husbidnums() As Long
   Public wifeidnums() As Long
   Public persconvrecs() As commonconstandstrucs.gedcomrec
   Public famsconvrecs() As commonconstandstrucs.gedcomrec
   Public refsconvrecs() As commonconstandstrucs.gedcomrec
   ''' <summary>
   ''' Output buffers written by the level 4 and 5 person filters and by the final conversion paths
   ''' of famsrecs, refsrecs and the filled readers; each such call overwrites the previous content.
   ''' </summary>
   Public persresultrecs() As commonconstandstrucs.gedcomrec
   Public famsresultrecs() As commonconstandstrucs.gedcomrec
   Public refsresultrecs() As commonconstandstrucs.gedcomrec
   Public persconvrecsid As Integer
   Public famsconvrecsid As Integer
   Public refsconvrecsid As Integer
   Public persresultrecsid As Integer
   Public famsresultrecsid As Integer
   Public refsresultrecsid As Integer
   Public loopfound As Boolean
   Public loopfirst As Integer
   Public personsadded As Boolean
   Private filein As sourcefile
   Public pers() As persrecords
   Public refs() As refrecords
   Public fams() As famrecords
   Public perssl_search As mysssl
   Public partssl As mysssl
   Public partshortssl As mysssl
   Public nopartssl As mysssl
   Public nopartshortssl As mysssl
   Public famreffedto As mysisl
   Public refreffedto As mysisl
   Public persreffedto As mysisl
   Public refnfrom As mysssl
   Public refnto As mysssl
   Public numpers As Integer
   Public numfams As Integer
   Public numrefs As Integer
   Public regel As String
   Public convdone As Boolean
   Public dialunsupmsgdone As Boolean
   Public dialoutunsupmsgdone As Boolean
   ''' <summary>
   ''' The equals flags, indices 1 to 8, that perssl_search was last built with;
   ''' getpersonseqfromsearch compares against them to decide whether to rebuild.
   ''' </summary>
   Public searchbuild() As Boolean
   ''' <summary>
   ''' Backing field of dsn, passed on to conversion and id helpers as the dataset number.
   ''' </summary>
   Public indexinarray As Integer
   Public ftwschemarecs() As ftwschema
   Public resetpointersactive As Boolean
   Public isactive As Boolean
   Public notresolved As Boolean
   Public relationsnamesfreqlist As mysisl

   ''' <summary>
   ''' The getter decodes the stored id through decodepersnum on each read, so the property holds
   ''' the person by id rather than by position; the setter reads pers(Value).id and so fails if
   ''' Value lies outside the pers array.
   ''' </summary>
   Public Property pers1() As Integer
      Get
         Return decodepersnum(pers1id, False)
      End Get
      Set(ByVal Value As Integer)
         pers1id = pers(Value).id
      End Set
   End Property
   Public Property fams1() As Integer
      Get
         Return decodefamsnum(fams1id, False)
      End Get
      Set(ByVal Value As Integer)
         fams1id = fams(Value).id
      End Set
   End Property
   Public Property refs1() As Integer
      Get
         Return decoderefsnum(refs1id, False)
      End Get
      Set(ByVal Value As Integer)
         refs1id = refs(Value).id
      End Set
   End Property

   Public Property pers2() As Integer
      Get
         Return decodepersnum(pers2id, False)
      End Get
      Set(ByVal Value As Integer)
         pers2id = pers(Value).id
      End Set
   End Property
   Public Property fams2() As Integer
      Get
         Return decodefamsnum(fams2id, False)
      End Get
      Set(ByVal Value As Integer)
         fams2id = fams(Value).id
      End Set
   End Property
   Public Property refs2() As Integer
      Get
         Return decoderefsnum(refs2id, False)
      End Get
      Set(ByVal Value As Integer)
         refs2id = refs(Value).id
      End Set
   End Property

   Public ReadOnly Property name() As String
      Get
         Return filein.shortname
      End Get
   End Property
   Public Property encode() As String
      Get
         Return filein.encoding
      End Get
      Set(ByVal Value As String)
         filein.encoding = Value
      End Set
   End Property
   ''' <summary>
   ''' Setting the name also sets shortname to the text after the last backslash: for
   ''' "C:\data\tree.ged" LastIndexOf gives 7, Mid starts at 1-based position 9 and yields
   ''' "tree.ged"; a value with no backslash, or one only at position 0, is used whole.
   ''' </summary>
   Public Property filename() As String
      Get
         Return filein.name
      End Get
      Set(ByVal Value As String)
         filein.name = Value
         If Value.LastIndexOf("\") > 0 Then
            filein.shortname = Mid(Value, Value.LastIndexOf("\") + 2)
         Else
            filein.shortname = Value
         End If
      End Set
   End Property
   ''' <summary>
   ''' A non-empty shortname is returned with a trailing space; otherwise the full name is returned,
   ''' which may itself be empty.
   ''' </summary>
   Public ReadOnly Property fsname() As String
      Get
         If filein.shortname <> "" Then Return filein.shortname & " " Else Return filein.name
      End Get
   End Property
   Public Property dsn() As Integer
      Get
         Return indexinarray
      End Get
      Set(ByVal Value As Integer)
         indexinarray = Value
      End Set
   End Property
   Public Property dialect() As String
      Get
         Return filein.dialect
      End Get
      Set(ByVal Value As String)
         filein.dialect = Value
      End Set
   End Property
   Public Property destination() As String
      Get
         Return filein.destination
      End Get
      Set(ByVal Value As String)
         filein.destination = Value
      End Set
   End Property

   ''' <summary>
   ''' Records are kept from index 1, so the upper bound doubles as the count; a Nothing array and
   ''' an array holding only element 0 both report 0. Setting a smaller value drops the records
   ''' above it, because ReDim Preserve keeps only elements up to the new bound.
   ''' </summary>
   Public Property numpersons() As Integer
      Get
         If Not pers Is Nothing Then
            Return pers.GetUpperBound(0)
         Else
            Return 0
         End If
      End Get
      Set(ByVal Value As Integer)
         If Not pers Is Nothing Then
            ReDim Preserve pers(Value)
         Else
            ReDim Preserve pers(Value)
         End If
      End Set
   End Property
   Public Property numrelations() As Integer
      Get
         If Not fams Is Nothing Then
            Return fams.GetUpperBound(0)
         Else
            Return 0
         End If
      End Get
      Set(ByVal Value As Integer)
         If Not fams Is Nothing Then
            ReDim Preserve fams(Value)
         Else
            ReDim fams(Value)
         End If
      End Set
   End Property
   Public Property numrefblocks() As Integer
      Get
         If Not refs Is Nothing Then
            Return refs.GetUpperBound(0)
         Else
            Return 0
         End If
      End Get
      Set(ByVal Value As Integer)
         ' ReDim Preserve also works on a Nothing array, creating it, so no Nothing check is
         ' needed here.
         ReDim Preserve refs(Value)
      End Set
   End Property

   ''' <summary>
   ''' dsnin 1 also clears the sort conditions and header labels of the person and family list forms
   ''' in Module1; any error from those objects is swallowed so that construction still completes.
   ''' </summary>
   Sub New(ByVal dsnin As Integer)
      dataset33 = New Dataset3
      ' Bounds 0 to 8 leave room for the eight flags at indices 1 to 8 that getpersonseqfromsearch
      ' compares.
      ReDim searchbuild(8)
      If dsnin = 1 Then
         Try
            Module1.perslist.sortCondition = ""
            Module1.perslist.Label2.Text = ""
            Module1.famslist.Label2.Text = ""
            Module1.famslist.sortCondition = ""
         Catch
         End Try
      End If
      dsn = dsnin
      filename = ""
      dialect = ""
      destination = ""
      famsl_search = New mysssl
      numpatlastpoinchack = 0
      numfatlastpoinchack = 0
      numratlastpoinchack = 0
      loopfound = False
      personsadded = False
      filein = New sourcefile
      perssl_search = New mysssl
      partssl = New mysssl
      partshortssl = New mysssl
      nopartssl = New mysssl
      nopartshortssl = New mysssl
      famreffedto = New mysisl
      refreffedto = New mysisl
      persreffedto = New mysisl
      refnfrom = New mysssl
      refnto = New mysssl
      convdone = False
      dialunsupmsgdone = False
      dialoutunsupmsgdone = False
      resetpointersactive = False
      isactive = False
      ' A new dataset starts with notresolved True and every other flag False.
      notresolved = True
   End Sub

   ''' <summary>
   ''' Without lookforfilter, or for an unfiltered person, this returns a clone of the stored
   ''' records. Otherwise filterlevel picks a reduced view, and nperss starts at numrecords elements
   ''' so that the copying cases fill indices 1 upward.
   ''' </summary>
   Default Public ReadOnly Property persrecs(ByVal i As Integer, ByVal lookforfilter As Boolean) As commonconstandstrucs.gedcomrec()
      Get
         Dim nperss(pers(i).numrecords) As commonconstandstrucs.gedcomrec
         If (Not lookforfilter) Or (Not pers(i).filtered) Then Return CType(pers(i).recs.Clone(), commonconstandstrucs.gedcomrec())
         Select Case filterlevel
            Case 1
               Dim virtrecs() As commonconstandstrucs.gedcomrec
               virtrecs = CType(pers(i).recs.Clone(), commonconstandstrucs.gedcomrec())
               Dim tt, wantlevel, nperss2 As Integer
               Dim virtloopfound As Boolean
               wantlevel = 99
               virtloopfound = False
               ' A _PRIVATE record sets wantlevel to its own level, so the following lines are
               ' skipped until one comes with a level number no greater than it. For a _PRIVATE at
               ' level 1, its level 2 and 3 lines are dropped and the next level 1 line is kept.
               For tt = 1 To virtrecs.GetUpperBound(0)
                  If virtrecs(tt).tag = commonconstandstrucs.gedtags.T_PRIVATE Then
                     wantlevel = virtrecs(tt).level
                  Else
                     If virtrecs(tt).level <= wantlevel Then
                        nperss2 += 1
                        ' Only this case grows the buffer, adding 200 elements at a time, before
                        ' the final ReDim trims it to the lines actually kept.
                        If nperss2 > nperss.GetUpperBound(0) Then
                           ReDim Preserve nperss(nperss.GetUpperBound(0) + 200)
                        End If
                        nperss(nperss2) = virtrecs(tt)
                        wantlevel = 99
                     End If
                  End If
               Next
               ReDim Preserve nperss(nperss2)
            ' Level 2 keeps level 0, NAME without its sub-lines, and NOTE, SOUR, REFN, NCHI, FAMS,
            ' FAMC, SEX and RIN with theirs. For example, 0 INDI, 1 NAME, 2 GIVN, 1 BIRT, 2 DATE,
            ' 1 NOTE, 2 CONT keeps INDI, NAME, NOTE and CONT.
            Case 2
               Dim virtrecs() As commonconstandstrucs.gedcomrec
               virtrecs = pers(i).recs
               Dim tt, nperss2 As Integer
               Dim virtloopfound As Boolean
               virtloopfound = False
               ' virtloopfound carries the decision made at the last level 1 line over to every
               ' deeper line below it.
               For tt = 1 To virtrecs.GetUpperBound(0)
                  If virtrecs(tt).level = 0 Then
                     nperss2 += 1
                     nperss(nperss2) = virtrecs(tt)
                  ElseIf virtrecs(tt).level = 1 Then
                     Select Case virtrecs(tt).tag
                        Case commonconstandstrucs.gedtags.TNAME
                           virtloopfound = False
                           nperss2 += 1
                           nperss(nperss2) = virtrecs(tt)
                        Case commonconstandstrucs.gedtags.TNOTE, commonconstandstrucs.gedtags.TSOUR, commonconstandstrucs.gedtags.TREFN, commonconstandstrucs.gedtags.TNCHI, commonconstandstrucs.gedtags.TFAMS, commonconstandstrucs.gedtags.TFAMC, commonconstandstrucs.gedtags.TSEX, commonconstandstrucs.gedtags.TRIN
                           virtloopfound = True
                           nperss2 += 1
                           nperss(nperss2) = virtrecs(tt)
                        Case Else
                           virtloopfound = False
                     End Select
                  Else
                     If virtloopfound Then
                           nperss2 += 1
                           nperss(nperss2) = virtrecs(tt)
                     End If
                  End If
               Next
               ReDim Preserve nperss(nperss2)
            Case 3
               Dim virtrecs() As commonconstandstrucs.gedcomrec
               virtrecs = pers(i).recs
               Dim tt, nperss2 As Integer
               Dim virtloopfound As Boolean
               virtloopfound = False
               ' Level 3 keeps name, sex and family links without sub-lines and only note, source
               ' and refn with theirs.
               For tt = 1 To virtrecs.GetUpperBound(0)
                  If virtrecs(tt).level = 0 Then
                     nperss2 += 1
                     nperss(nperss2) = virtrecs(tt)
                  ElseIf virtrecs(tt).level = 1 Then
                     Select Case virtrecs(tt).tag
                        Case commonconstandstrucs.gedtags.TNAME, commonconstandstrucs.gedtags.TSEX, commonconstandstrucs.gedtags.TFAMS, commonconstandstrucs.gedtags.TFAMC
                           virtloopfound = False
                           nperss2 += 1
                           nperss(nperss2) = virtrecs(tt)
                        Case commonconstandstrucs.gedtags.TNOTE, commonconstandstrucs.gedtags.TSOUR, commonconstandstrucs.gedtags.TREFN
                           virtloopfound = True
                           nperss2 += 1
                           nperss(nperss2) = virtrecs(tt)
                        Case Else
                           virtloopfound = False
                     End Select
                  Else
                     If virtloopfound Then
                        nperss2 += 1
                        nperss(nperss2) = virtrecs(tt)
                     End If
                  End If
               Next
               ReDim Preserve nperss(nperss2)
            Case 4
               ' Level 4 rebuilds the person from stored fields: header, name and sex, then every
               ' refn, note and family link line at any depth, without their other sub-lines. The
               ' result lives in persresultrecs, and the next level 4 or 5 call replaces it.
               ReDim persresultrecs(3)
               persresultrecs(1) = pers(i).recs(1)
               persresultrecs(2).level = 1
               persresultrecs(2).tag = commonconstandstrucs.gedtags.TNAME
               persresultrecs(2).data = pers(i).name
               persresultrecs(3).level = 1
               persresultrecs(3).tag = commonconstandstrucs.gedtags.TSEX
               persresultrecs(3).data = pers(i).sex
               Dim tt As Integer
               For tt = 1 To pers(i).numrecords
                  If pers(i).recs(tt).tag = commonconstandstrucs.gedtags.TREFN Or pers(i).recs(tt).tag = commonconstandstrucs.gedtags.TNOTE Or pers(i).recs(tt).tag = commonconstandstrucs.gedtags.TFAMS Or pers(i).recs(tt).tag = commonconstandstrucs.gedtags.TFAMC Then
                     ReDim Preserve persresultrecs(persresultrecs.GetUpperBound(0) + 1)
                     persresultrecs(persresultrecs.GetUpperBound(0)) = pers(i).recs(tt)
                  End If
               Next
               Return persresultrecs
            Case 5
               ' Same shape as level 4, but the name line carries a fixed placeholder text instead
               ' of the person's name.
               ReDim persresultrecs(3)
               persresultrecs(1) = pers(i).recs(1)
               persresultrecs(2).level = 1
               persresultrecs(2).tag = commonconstandstrucs.gedtags.TNAME
               persresultrecs(2).data = "Privacy/Filter/"
               persresultrecs(3).level = 1
               persresultrecs(3).tag = commonconstandstrucs.gedtags.TSEX
               persresultrecs(3).data = pers(i).sex
               Dim tt As Integer
               For tt = 1 To pers(i).numrecords
                  If pers(i).recs(tt).tag = commonconstandstrucs.gedtags.TREFN Or pers(i).recs(tt).tag = commonconstandstrucs.gedtags.TNOTE Or pers(i).recs(tt).tag = commonconstandstrucs.gedtags.TFAMS Or pers(i).recs(tt).tag = commonconstandstrucs.gedtags.TFAMC Then
                     ReDim Preserve persresultrecs(persresultrecs.GetUpperBound(0) + 1)
                     persresultrecs(persresultrecs.GetUpperBound(0)) = pers(i).recs(tt)
                  End If
               Next
               Return persresultrecs
            Case 6
               ' Level 6 hides the person entirely, so callers must handle a Nothing result.
               Return Nothing
         End Select
         Return nperss
      End Get
   End Property
   ''' <summary>
   ''' With lookforfilter, the family is first marked filtered if its husband, wife or any child is
   ''' filtered. The flag is only ever set here, not cleared. The records are then copied, or
   ''' converted for the final dialect, and cut down by filterlevel like persrecs. Any filterlevel
   ''' outside 1 to 6 reaches the end of the getter, which yields Nothing.
   ''' </summary>
   Public ReadOnly Property famsrecs(ByVal i As Integer, ByVal final As Boolean, ByVal finaldial As String, ByVal lookforfilter As Boolean) As commonconstandstrucs.gedcomrec()
      Get
         Dim husb As Integer
         Dim wife As Integer
         Dim husbfilt As Boolean = False
         Dim wifefilt As Boolean = False
         Dim kindfilt As Boolean = False
         If lookforfilter Then
            husb = decodepersnum(fams(i).husbid, False)
            ' A decoded number above 0 is treated as a valid pers index; anything else leaves the
            ' flag False.
            If husb > 0 Then husbfilt = pers(husb).filtered
            wife = decodepersnum(fams(i).wifeid, False)
            If wife > 0 Then wifefilt = pers(wife).filtered
            kindfilt = False
            Dim k As Integer
            For k = 1 To fams(i).chilcnt
               Dim kind As Integer = decodepersnum(fams(i).chilid(k), False)
               If kind > 0 Then
                  kindfilt = pers(kind).filtered
                  ' Leaving at the first filtered child is what keeps kindfilt True; without it, a
                  ' later unfiltered child would overwrite the value.
                  If kindfilt Then Exit For
               End If
            Next
            If husbfilt Or wifefilt Or kindfilt Then fams(i).filtered = True
         End If
         Dim nfamss() As commonconstandstrucs.gedcomrec
         If final Then
            ' The converted records go to the shared famsresultrecs buffer, so the header rewrite
            ' on the next line lands there too.
            famsresultrecs = convertrecsintermed(fams(i).recs, finaldial, i, dsn)
            nfamss = famsresultrecs
         Else
            nfamss = CType(fams(i).recs.Clone(), commonconstandstrucs.gedcomrec())
         End If
         ' The level 0 data is replaced by the id string that famsnumtoidstring builds from the
         ' family number and dsn.
         nfamss(1).data = famsnumtoidstring(i, dsn)
            ' fams(i).filtered may have been set by the check above during this same call.
            If Not (fams(i).filtered And lookforfilter) Then Return CType(nfamss.Clone(), commonconstandstrucs.gedcomrec())
            Select Case filterlevel
               ' Levels 1 and 2 keep everything except _PRIVATE records and the deeper lines under
               ' them.
               Case 1, 2
                  Dim nfamss2(nfamss.GetUpperBound(0)) As commonconstandstrucs.gedcomrec
                  Dim wantlevel, tt, kk As Integer
                  Dim virtloopfound As Boolean
                  wantlevel = 99
                  virtloopfound = False
                  For tt = 1 To nfamss.GetUpperBound(0)
                     If nfamss(tt).tag = commonconstandstrucs.gedtags.T_PRIVATE Then
                        wantlevel = nfamss(tt).level
                     Else
                        If nfamss(tt).level <= wantlevel Then
                           kk = kk + 1
                           nfamss2(kk) = nfamss(tt)
                           wantlevel = 99
                        End If
                     End If
                  Next
                  ReDim Preserve nfamss2(kk)
                  Return CType(nfamss2.Clone, commonconstandstrucs.gedcomrec())
               ' Level 3 keeps level 0 and any line tagged HUSB, WIFE, CHIL, NCHI, SOUR, ASSO or
               ' SUBM at whatever depth; sub-lines under them are dropped unless they carry one of
               ' these tags themselves.
               Case 3
                  Dim nfamss2(nfamss.GetUpperBound(0)) As commonconstandstrucs.gedcomrec
                  Dim tt, kk As Integer
                  For tt = 1 To nfamss.GetUpperBound(0)
                     If nfamss(tt).level = 0 Then
                        kk = kk + 1
                        nfamss2(kk) = nfamss(tt)
                     Else
                        Select Case nfamss(tt).tag
                           Case commonconstandstrucs.gedtags.THUSB, commonconstandstrucs.gedtags.TWIFE, commonconstandstrucs.gedtags.TCHIL, commonconstandstrucs.gedtags.TNCHI, commonconstandstrucs.gedtags.TSOUR, commonconstandstrucs.gedtags.TASSO, commonconstandstrucs.gedtags.THUSB, commonconstandstrucs.gedtags.TWIFE, commonconstandstrucs.gedtags.TSUBM
                              kk = kk + 1
                              nfamss2(kk) = nfamss(tt)
                        End Select
                     End If
                  Next
                  ReDim Preserve nfamss2(kk)
                  Return CType(nfamss2.Clone, commonconstandstrucs.gedcomrec())
               ' Levels 4 and 5 keep only the level 0 record and husband, wife and child
               ' lines.
               Case 4, 5
                  Dim nfamss2(nfamss.GetUpperBound(0)) As commonconstandstrucs.gedcomrec
                  Dim tt, kk As Integer
                  For tt = 1 To nfamss.GetUpperBound(0)
                     If nfamss(tt).level = 0 Then
                        kk = kk + 1
                        nfamss2(kk) = nfamss(tt)
                     Else
                        Select Case nfamss(tt).tag
                           Case commonconstandstrucs.gedtags.THUSB, commonconstandstrucs.gedtags.TWIFE, commonconstandstrucs.gedtags.TCHIL
                              kk = kk + 1
                              nfamss2(kk) = nfamss(tt)
                        End Select
                     End If
                  Next
                  ReDim Preserve nfamss2(kk)
                  Return CType(nfamss2.Clone, commonconstandstrucs.gedcomrec())
               Case 6
                  ' The family disappears only when the husband side is negative or filtered and
                  ' the wife side is too. With a filtered husband and an unfiltered wife, the
                  ' family stays and each member line is checked on its own.
                  If husb < 0 Or husbfilt Then
                     If wife < 0 Or wifefilt Then
                        Return Nothing
                     End If
                  End If
                  Dim nfamss2(nfamss.GetUpperBound(0)) As commonconstandstrucs.gedcomrec
                  Dim tt, kk As Integer
                  Dim husb2 As Integer
                  For tt = 1 To nfamss.GetUpperBound(0)
                     If nfamss(tt).level = 0 Then
                        kk = kk + 1
                        nfamss2(kk) = nfamss(tt)
                     Else
                        Select Case nfamss(tt).tag
                           Case commonconstandstrucs.gedtags.THUSB, commonconstandstrucs.gedtags.TWIFE, commonconstandstrucs.gedtags.TCHIL
                              ' Husband, wife and child lines survive only when the person
                              ' their data points to is not filtered.
                              husb2 = decodepersnum(nfamss(tt).data, False)
                              ' OrElse keeps a line whose data does not decode to a number of 1 or
                              ' more, and prevents indexing pers with 0 or a negative value.
                              If husb2 < 1 OrElse pers(husb2).filtered = False Then
                                 kk = kk + 1
                                 nfamss2(kk) = nfamss(tt)
                              End If
                        End Select
                     End If
                  Next
                  ReDim Preserve nfamss2(kk)
                  Return CType(nfamss2.Clone, commonconstandstrucs.gedcomrec())
            End Select
      End Get
   End Property
    ''' <summary>
    ''' Returns Nothing when the reference block has no records. Otherwise it passes a clone,
    ''' converted first when final is set and then stored in refsresultrecs, through remtag0.
    ''' </summary>
    Public ReadOnly Property refsrecs(ByVal i As Integer, ByVal final As Boolean, ByVal finaldial As String) As commonconstandstrucs.gedcomrec()
        Get
            If refs(i).recs Is Nothing Then Return Nothing
            If final Then
                refsresultrecs = convertrecsintermed(CType(refs(i).recs.Clone(), commonconstandstrucs.gedcomrec()), finaldial, i, dsn)
                Return remtag0(refsresultrecs)
            Else
                Return remtag0(CType(refs(i).recs.Clone(), commonconstandstrucs.gedcomrec()))
            End If
        End Get
    End Property
   Public Sub assoadd(ByVal indifrom As String, ByVal indito As String, ByVal rela As String, ByVal famnaar As String, ByVal quay As String)
      If Not indito.StartsWith("@") Then indito = "@" & indito & "@"
      If famnaar <> "." Then
         If Not famnaar.StartsWith("@") Then famnaar = "@" & famnaar & "@"
      End If
      dataset33.asstable.AddasstableRow(indifrom, indito, rela, famnaar, quay)
   End Sub
   ''' <summary>
   ''' Builds a DataTable.Select filter of the form keyfield='value' with single quotes doubled, so
   ''' O'Brien becomes 'O''Brien'. keyfield goes in unquoted and must be a column name. Every
   ''' matching row gets valuenew, and no match changes nothing.
   ''' </summary>
   Public Sub assosetfieldto(ByVal keyfield As String, ByVal valueoud As String, ByVal valuenew As String)
      Dim assos() As System.Data.DataRow = dataset33.asstable.Select(keyfield & "='" & Replace(valueoud, "'", "''") & "'")
      If assos.Length <> 0 Then
         Dim assorec As System.Data.DataRow
         For Each assorec In assos
            assorec.BeginEdit()
            assorec.Item(keyfield) = valuenew
            assorec.EndEdit()
         Next
      End If
   End Sub
   ''' <summary>
   ''' Uses the same filter form as assosetfieldto and returns the matching rows, an empty array
   ''' when none match.
   ''' </summary>
   Public Function assoget(ByVal keyfield As String, ByVal value As String) As System.Data.DataRow()
      Return dataset33.asstable.Select(keyfield & "='" & Replace(value, "'", "''") & "'")
   End Function
   Public ReadOnly Property refsrecsfilled(ByVal refsno As Integer, ByVal final As Boolean, ByVal finaldial As String) As commonconstandstrucs.gedcomrec()
      Get
         Dim s As Integer
         Dim nrefss() As commonconstandstrucs.gedcomrec
         nrefss = CType(refs(refsno).recs.Clone(), commonconstandstrucs.gedcomrec())
         s = 2
         While s <= nrefss.GetUpperBound(0)
            If nrefss(s).data Is Nothing Then nrefss(s).data = ""
            If nrefss(s).data.IndexOf("@") = 0 And nrefss(s).data.LastIndexOf("@") >= 2 Then
               Dim refnrref As Integer = decoderefsnum(nrefss(s).data & " " & Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), nrefss(s).tag), 2), False)
               ' On a hit, the pointer line loses its data and gains the referenced records 2 to
               ' l-1 right after it. Each level is raised by the pointer line's level, so a level
               ' 1 record under a level 1 line becomes level 2.
               If refnrref >= 0 Then
                  Dim l As Integer = refs(refnrref).numrecords
                  Dim startlevel = nrefss(s).level + 1
                  nrefss(s).data = ""
                  Dim extra As Integer
                  For extra = 2 To l - 1
                     Dim srec As Integer = s + extra - 1
                     insertgedcomrec(nrefss, srec, -1, 1)
                     nrefss(s + extra - 1) = refs(refnrref).recs(extra)
                     nrefss(s + extra - 1).level = nrefss(s + extra - 1).level + (startlevel - 1)
                  Next
                  ' Resetting to 1 makes the next pass restart at record 2, so pointers inside the
                  ' inserted records are expanded as well.
                  s = 1
               Else
                  ' An unresolved pointer line is removed, and s steps back so that the line
                  ' shifted into its place is examined next.
                  removegedcomrec(nrefss, s)
                  s = s - 1
               End If
            End If
            s += 1
         End While
         ' Nothing is returned when no records remain beyond index 0.
         If nrefss Is Nothing Then Return Nothing
         If nrefss.GetUpperBound(0) < 1 Then Return Nothing
         If final Then
            refsresultrecs = convertrecsintermed(nrefss, finaldial, refsno, dsn)
            Return remtag0(refsresultrecs)
         Else
            Return remtag0(nrefss)
         End If
      End Get
   End Property
   ''' <summary>
   ''' Works like refsrecsfilled but differs in three ways: it needs data that both starts and ends
   ''' with @ and a lookup result above 0, it copies records 2 to l with levels raised by the
   ''' pointer line's level, and it keeps unresolved pointer lines unchanged instead of removing
   ''' them.
   ''' </summary>
   Public ReadOnly Property famsrecsfilled(ByVal famsno As Integer, ByVal final As Boolean, ByVal finaldial As String) As commonconstandstrucs.gedcomrec()
      Get
         Dim s As Integer
         Dim nfamss() As commonconstandstrucs.gedcomrec
         nfamss = CType(fams(famsno).recs.Clone(), commonconstandstrucs.gedcomrec())
         s = 2
         While s <= nfamss.GetUpperBound(0)
            If nfamss(s).data Is Nothing Then nfamss(s).data = ""
            ' Husband, wife and child lines are never expanded; famsrecs reads the data of
            ' these lines as person numbers.
            If Not nfamss(s).tag = commonconstandstrucs.gedtags.THUSB And Not nfamss(s).tag = commonconstandstrucs.gedtags.TWIFE And Not nfamss(s).tag = commonconstandstrucs.gedtags.TCHIL Then
               If nfamss(s).data <> "" Then
                  If nfamss(s).data.StartsWith("@") And nfamss(s).data.EndsWith("@") Then
                     Dim refnrref As Integer = decoderefsnum(nfamss(s).data & " " & Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), nfamss(s).tag), 2), False)
                     If refnrref > 0 Then
                        Dim l As Integer = refs(refnrref).numrecords
                        Dim startlevel = nfamss(s).level
                        nfamss(s).data = ""
                        Dim extra As Integer
                        For extra = 2 To l
                           Dim srec As Integer = s + extra - 1
                           insertgedcomrec(nfamss, srec, -1, 1)
                           nfamss(s + extra - 1) = refs(refnrref).recs(extra)
                           nfamss(s + extra - 1).level = nfamss(s + extra - 1).level + startlevel
                        Next
                        ' Restarting the scan lets pointers inside the spliced-in records be
                        ' expanded too.
                        s = 1
                     End If
                  End If
               End If
            End If
            s += 1
         End While
         If final Then
            famsresultrecs = convertrecsintermed(nfamss, finaldial, famsno, dsn)
            Return remtag0(famsresultrecs)
         Else
            Return remtag0(nfamss)
         End If
      End Get
    End Property
   ''' <summary>
   ''' Fetches the person's records through getpersondatarecsnew into pb and writes them from index
   ''' 1 on, one writerecout call per record.
   ''' </summary>
   Public Sub writepersonlong(ByRef persseqno As Integer, ByRef fileno As Integer, ByRef toscreen As Object)
      Dim pt As Integer
      Dim pb As commonconstandstrucs.gedcomrec()
      getpersondatarecsnew(persseqno, pb, False, False, True)
      For pt = 1 To pb.GetUpperBound(0)
         writerecout(pb(pt), fileno)
      Next
   End Sub
   ''' <summary>
   ''' Writes four log lines: the name passed through unslash with sex and id, then born, baptised
   ''' and died, each under a label looked up in taalfile and followed by date and place.
   ''' </summary>
   Public Sub writepersonshort(ByRef persseqno As Integer, ByRef fileno As Integer)
      logging.logsschrijfregel(fileno, "pers(persseqno):    " & unslash(pers(persseqno).name) & "     " & pers(persseqno).sex & "     " & pers(persseqno).id)
      logging.logsschrijfregel(fileno, taalfile.getvalue("_Born", Nothing) & ": " & pers(persseqno).birtdate & " " & pers(persseqno).birtplac)
      logging.logsschrijfregel(fileno, taalfile.getvalue("_Baptised", Nothing) & ": " & pers(persseqno).chrdate & " " & pers(persseqno).chrplac)
      logging.logsschrijfregel(fileno, taalfile.getvalue("_Died", Nothing) & ": " & pers(persseqno).deatdate & " " & pers(persseqno).deatplac)
   End Sub
   ''' <summary>
   ''' Rebuilds perssl_search only when it is empty or when any of the flags equals(1) to equals(8)
   ''' differs from the set it was last built with, then records the new set.
   ''' </summary>
   Public Sub getpersonseqfromsearch(ByRef searchstr As String, ByRef equals() As Boolean, ByRef results() As String, ByRef toscreen As Object)
      Try
         If perssl_search.count = 0 _
               Or equals(1) <> searchbuild(1) _
               Or equals(2) <> searchbuild(2) _
               Or equals(3) <> searchbuild(3) _
               Or equals(4) <> searchbuild(4) _
               Or equals(5) <> searchbuild(5) _
               Or equals(6) <> searchbuild(6) _
               Or equals(7) <> searchbuild(7) _
               Or equals(8) <> searchbuild(8) _
               Then
            persbuildsearchsl(equals, Nothing)
            Dim ls As Integer
            For ls = 1 To 8
               searchbuild(ls) = equals(ls)
            Next
         End If
      Catch
         persbuildsearchsl(equals, toscreen)
         Dim ls As Integer
         For ls = 1 To 8
            searchbuild(ls) = equals(ls)
         Next
      End Try
      ' Keys are looked up in upper case, so "smith" is searched as "SMITH"; the matches go into
      ' results.
      perssl_search.listofvaluesforkey(searchstr.ToUpper, results)
   End Sub
End Structure
