''' <summary>
''' Translates control texts and string arrays through taalfile, asking the user via lang_supp_gui
''' when an entry is missing and saving the answer back. Both functions also write the result into
''' their ByRef argument, so the caller's control or variable ends up translated as well as
''' receiving the return value.
''' </summary>
Module language_support
    Public getvertaalactive As Boolean = False
    Public Function getlanvalue(ByRef targetcontrol As Object, ByVal targetcontrol_name As String, ByVal filenametaal As String) As String
        Dim lanvalue As String, deftext As String, deftext_prev As String
        Dim targetcontrol_type As String
        deftext = ""
        targetcontrol_type = ""
        lanvalue = ""

        ' Late binding decides how the value is read and later written back: controls use .text,
        ' while a String has no Text member, falls through to ToString, and so the caller's
        ' variable itself is replaced.
        Try
            deftext = targetcontrol.text
            targetcontrol_type = ".text"
        Catch
            Try
                deftext = targetcontrol.ToString
                targetcontrol_type = ".tostring"

            Catch
                deftext = targetcontrol
                targetcontrol_type = "pure"


            End Try
        End Try
        If targetcontrol_type = ".text" Then

            ' Empty text, or text whose first five letters match one of these prefixes in any
            ' case, is returned untranslated and nothing is saved.
            Select Case UCase(Left(deftext, 5))
                Case "", "LABEL", "LINKL", "GROUP", "BUTTO", "CHECK", "RADIO", "PANEL", "COMBO"
                    Return deftext
            End Select
        End If
        deftext_prev = deftext
        lanvalue = taalfile.getvalue(targetcontrol_name, deftext)
        ' If neither the file nor the dialog gives any text, lanvalue stays empty and the control
        ' or variable is set to empty below.
        If lanvalue = "" And deftext <> "" Then
            Dim temp_taal = lang_supp_gui.getvertaling(filenametaal, deftext_prev)
            If temp_taal <> "" Then
                lanvalue = temp_taal
                taalfile.setvalue(targetcontrol_name, temp_taal)
            End If
        End If
        If targetcontrol_type = ".text" Then
            targetcontrol.text = lanvalue
        Else
            targetcontrol = lanvalue
        End If
        Return lanvalue
    End Function
    Function getarraylanvalue(ByRef arraytoset As Object, ByVal arraytosetname As String, ByVal filenametaal As String) As String()
        Dim deftext As String
        Dim deftext_prev As String
        Dim i As Integer
        If arraytoset Is Nothing Then
            ReDim arraytoset(0)
        End If

        ' A missing stored array is sized like the input; otherwise the shorter of the two arrays
        ' is grown so both share one upper bound before the loop.
        getarraylanvalue = taalfile.getstringarrayvalues(arraytosetname)
        If getarraylanvalue Is Nothing Then
            ReDim getarraylanvalue(arraytoset.GetUpperBound(0))
        Else
            If arraytoset.GetUpperBound(0) < getarraylanvalue.GetUpperBound(0) Then
                ReDim Preserve arraytoset(getarraylanvalue.GetUpperBound(0))
            ElseIf arraytoset.GetUpperBound(0) > getarraylanvalue.GetUpperBound(0) Then
                ReDim Preserve getarraylanvalue(arraytoset.GetUpperBound(0))
            End If
        End If
        ' Index 0 is never filled. When the file name contains "English" the caller's own element
        ' is taken as is; otherwise the user is asked, and each accepted entry saves the whole
        ' array at once.
        For i = 1 To getarraylanvalue.GetUpperBound(0)
            If getarraylanvalue.GetValue(i) = "" Then
                If InStr(filenametaal, "English") > 0 Then
                    deftext = arraytoset(i)
                Else
                    deftext_prev = arraytoset(i)
                    Dim temp_taal = lang_supp_gui.getvertaling(filenametaal, deftext_prev)
                    arraytoset(i) = deftext_prev
                    deftext = temp_taal
                End If
                If deftext <> "" And deftext <> "language file corrupt switched to defaults" Then
                    getarraylanvalue.SetValue(deftext, i)
                    taalfile.setstringarrayvalues(arraytosetname, getarraylanvalue, filenametaal)
                End If
            End If
            ' The marker text restarts the loop at index 1, since Next adds one to 0, and deftext
            ' is cleared so the following elements do not trigger the restart again.
            If deftext = "language file corrupt switched to defaults" Then
                i = 0
                deftext = ""
            End If
        Next
        arraytoset = getarraylanvalue


        taalfile.setstringarrayvalues(arraytosetname, arraytoset, filenametaal)
        Return getarraylanvalue
    End Function
End Module
