' Keeps a shareware trial and a registration check in the registry for the running major and minor
' version. Protection_REGCODE turns on shareware mode. It returns True only when a stored email
' and code pass Protection_CheckRegistrationCode, and otherwise it shows frmProtection.
' Protection_BETA counts the days of use and writes them to a primary key. It also keeps an
' encoded copy of the same counters under a second key, and on each run the larger of the two
' values wins. Protection_SharewareMode is shared state: it starts False, so Protection_BETA marks
' expiry only if Protection_REGCODE has already run and no code has passed since.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module Protection

''' <summary>
''' Set True by Protection_REGCODE and False after a code passes the check. Protection_BETA only
''' sets the expired flag while it is True.
''' </summary>
Public Protection_SharewareMode As Boolean
Public Protection_DaysUsed As Integer
''' <summary>
''' Product name used in registry paths, in messages and in the Offset sum. An empty value is
''' replaced by the default name.
''' </summary>
Public Protection_Product As String

''' <summary>
''' Reads the counters, merges them with the encoded copy, advances the day count, applies the
''' limits and writes everything back. If the result is expired, the process ends.
''' </summary>
Sub Protection_BETA()
    Dim Protection_FirstDate As String
    Dim Protection_LastDate As String
    Dim Protection_Days As String
    Dim Protection_Expired As String
    Dim Protection_TimesUsed As String
    Dim Protection_RootkeyString As String
    
    ' The path holds the major version and a two-digit minor, so version 3.5 uses "\3.05" and each
    ' minor version keeps its own counters.
    Protection_RootkeyString = "Software\lanriBex\" & My.Application.Info.Version.Major & "." & VB6.Format(My.Application.Info.Version.Minor, "00")
    
    Dim Protection_RegCode As String
    Dim Protection_RegCodeString As String
    
    Protection_RegCodeString = "Software\C07d5D\" & My.Application.Info.Version.Major & "." & VB6.Format(My.Application.Info.Version.Minor, "00")
    
    Protection_FirstDate = RegKeys.GetKeyValue(RegKeys.HKEY_LOCAL_MACHINE, Protection_RootkeyString, "FirstDate")
    ' Dates are whole OLE Automation day numbers. A missing value starts at today, so on a first
    ' run the day count stays 0.
    If Protection_FirstDate = "" Then Protection_FirstDate = CLng(Now.ToOADate)
    
    Protection_LastDate = RegKeys.GetKeyValue(RegKeys.HKEY_LOCAL_MACHINE, Protection_RootkeyString, "LastDate")
    If Protection_LastDate = "" Then Protection_LastDate = CLng(Now.ToOADate)
    
    Protection_Days = RegKeys.GetKeyValue(RegKeys.HKEY_LOCAL_MACHINE, Protection_RootkeyString, "Days")
    If Protection_Days = "" Then Protection_Days = "0"
    
    Protection_Expired = RegKeys.GetKeyValue(RegKeys.HKEY_LOCAL_MACHINE, Protection_RootkeyString, "Expired")
    
    Protection_TimesUsed = RegKeys.GetKeyValue(RegKeys.HKEY_LOCAL_MACHINE, Protection_RootkeyString, "TimesUsed")
    If Protection_TimesUsed = "" Then Protection_TimesUsed = "0"
       
    ' The value name ends with the revision number, so each revision has its own encoded copy.
    Protection_RegCode = RegKeys.GetKeyValue(RegKeys.HKEY_LOCAL_MACHINE, Protection_RegCodeString, "Registration" & My.Application.Info.Version.Revision)
    
    ' The copy is four six-digit fields joined by hyphens: 4×6+3 = 27 characters, with fields
    ' starting at positions 1, 8, 15 and 22.
    If Protection_RegCode <> "" And Len(Protection_RegCode) = 27 Then
        Dim Protection_RegCodeFirstDate As String
        Dim Protection_RegCodeLastDate As String
        Dim Protection_RegCodeDays As String
        Dim Protection_RegCodeInstalls As Integer
        
        ' The dates are stored as they are. The day count and the revision are stored as 37316
        ' minus the value, so the field "037306" reads back as 10 days.
        Protection_RegCodeFirstDate = CInt(Mid(Protection_RegCode, 1, 6))
        Protection_RegCodeLastDate = CInt(Mid(Protection_RegCode, 8, 6))
        Protection_RegCodeDays = Val(CStr(37316 - Val(Mid(Protection_RegCode, 15, 6))))
        Protection_RegCodeInstalls = Val(CStr(37316 - Val(Mid(Protection_RegCode, 22, 6))))
        
        ' A copy is merged only if it was written by this same revision. For each field the larger
        ' number is kept, so lowering only the primary values does not lower the totals.
        If Protection_RegCodeInstalls = My.Application.Info.Version.Revision Then
            ' dit is dezelfde install...
            
            If Val(Protection_RegCodeFirstDate) > Val(Protection_FirstDate) Then
                Protection_FirstDate = Protection_RegCodeFirstDate
            End If
            
            If Val(Protection_RegCodeLastDate) > Val(Protection_LastDate) Then
                Protection_LastDate = Protection_RegCodeLastDate
            End If
            
            If Val(Protection_RegCodeDays) > Val(Protection_Days) Then
                Protection_Days = Protection_RegCodeDays
            End If
        End If
        
        
    End If
    
    ' The day count rises by at most one per run, whatever the gap since the last date. Str adds a
    ' leading space, for example " 5", which Val reads back without trouble.
    If CDbl(Protection_LastDate) <> CLng(Now.ToOADate) Then
        ' dag is verschillend, dus de Shareware wordt 1 dag minder bruikbaar
        Protection_Days = Str(Val(Protection_Days) + 1)
        Protection_LastDate = CLng(Now.ToOADate)
        
        ' Expires after 70 distinct days of use, counted only in shareware mode.
        If Val(Protection_Days) >= 70 And Protection_SharewareMode Then
            Protection_Expired = "YES"
        End If
    
    End If
    
    ' Also expires once more than 100 days have passed since the first date. For example, first
    ' date 45000 and today 45101 gives 101.
    If CLng(Now.ToOADate) - Val(Protection_FirstDate) > 100 And Protection_SharewareMode Then
        Protection_Expired = "YES"
    End If
    
    ' Counts every call, even on the same day.
    Protection_TimesUsed = Str(Val(Protection_TimesUsed) + 1)
    
    ' Rebuilds the encoded copy in the layout parsed above. Int drops any fraction from the dates
    ' read back.
    Protection_RegCode = VB6.Format(Int(CDbl(Protection_FirstDate)), "000000") & "-" & VB6.Format(Int(CDbl(Protection_LastDate)), "000000") & "-" & VB6.Format(37316 - Int(CDbl(Protection_Days)), "000000") & "-" & VB6.Format(37316 - Int(My.Application.Info.Version.Revision), "000000")
    
    RegKeys.UpdateKey(RegKeys.HKEY_LOCAL_MACHINE, Protection_RootkeyString, "FirstDate", Protection_FirstDate)
    RegKeys.UpdateKey(RegKeys.HKEY_LOCAL_MACHINE, Protection_RootkeyString, "LastDate", Protection_LastDate)
    RegKeys.UpdateKey(RegKeys.HKEY_LOCAL_MACHINE, Protection_RootkeyString, "Days", Protection_Days)
    RegKeys.UpdateKey(RegKeys.HKEY_LOCAL_MACHINE, Protection_RootkeyString, "TimesUsed", Protection_TimesUsed)
    
    RegKeys.UpdateKey(RegKeys.HKEY_LOCAL_MACHINE, Protection_RegCodeString, "Registration" & My.Application.Info.Version.Revision, Protection_RegCode)

    
    ' Only a non-empty flag is written, so a stored "YES" is never cleared here. It is read back
    ' on later runs and ends them too, even outside shareware mode.
    If Protection_Expired <> "" Then
        RegKeys.UpdateKey(RegKeys.HKEY_LOCAL_MACHINE, Protection_RootkeyString, "Expired", Protection_Expired)
    End If
    
    If Protection_Expired = "YES" Then
        ' Shows the notice and opens the web page. End then stops the process at once, so nothing
        ' after this call runs.
        MsgBox("This version of " & Protection_Product & " has expired!" & vbCrLf & "Please visit the " & Protection_Product & " website to obtain the latest version or to register.", MsgBoxStyle.Information, "Expired!")
        
        Call System.Diagnostics.Process.Start("http://www.shareware-vendor.example")
        End
    End If
    
End Sub

''' <summary>
''' Returns True when the pair under the version key passes the check. Otherwise it shows
''' frmProtection modally and returns False once the dialog closes.
''' </summary>
Function Protection_REGCODE() As Boolean
    Dim RootString As String
    Dim EMail As String
    Dim RegistrationCode As String
    
    ' Shareware mode is switched on before any check, and only a passing check switches it off.
    Protection_SharewareMode = True
    
    If Protection_Product = "" Then Protection_Product = "lanriBex"

    RootString = "Software\" & Protection_Product
    
    Dim s1 As String
    
    ' The first-use date is written once as yyyy/mm/dd and is never overwritten here.
    s1 = RegKeys.GetKeyValue(RegKeys.HKEY_LOCAL_MACHINE, RootString, "StartUseDate")
    If s1 = "" Then
        RegKeys.UpdateKey(RegKeys.HKEY_LOCAL_MACHINE, RootString, "StartUseDate", VB6.Format(Now, "yyyy/mm/dd"))
    End If
    
    RootString = "Software\" & Protection_Product & "\" & My.Application.Info.Version.Major & "." & VB6.Format(My.Application.Info.Version.Minor, "00")
    
    EMail = RegKeys.GetKeyValue(RegKeys.HKEY_LOCAL_MACHINE, RootString, "EMail")
    RegistrationCode = RegKeys.GetKeyValue(RegKeys.HKEY_LOCAL_MACHINE, RootString, "RegistrationCode")
    
    If EMail <> "" And RegistrationCode <> "" Then
        If Protection_CheckRegistrationCode(RegistrationCode, EMail) Then
            Protection_REGCODE = True
            Exit Function
        End If
    End If
    
    ' Falls back to the product-level key, used only to prefill the dialog.
    RootString = "Software\" & Protection_Product
    
    EMail = RegKeys.GetKeyValue(RegKeys.HKEY_LOCAL_MACHINE, RootString, "EMail")
    RegistrationCode = RegKeys.GetKeyValue(RegKeys.HKEY_LOCAL_MACHINE, RootString, "RegistrationCode")
    
    If EMail <> "" And RegistrationCode <> "" Then
        frmProtection.Text1.Text = EMail
        frmProtection.Text2.Text = RegistrationCode
        ' Lets the form process the new text before the modal dialog opens.
        Application.DoEvents()
        frmProtection.ShowDialog()
    Else
        frmProtection.ShowDialog()
    End If
    
    Protection_REGCODE = False
    
End Function

''' <summary>
''' The first 10 characters must equal the code generated from the email. Characters 11 to 30 are
''' then each shifted by one, based on the matching character among the first 10, to build RegInfo.
''' On the success path the pair is stored and shareware mode is cleared.
''' </summary>
Public Function Protection_CheckRegistrationCode(ByVal RegCode As String, ByVal EMail As String) As Boolean
    Dim i, Offset As Integer
    Dim RegInfo As String
    Dim SHAObject As System.Security.Cryptography.SHA256CryptoServiceProvider
    Dim Hash As String
    Dim Tel1 As Short
    Dim Tel As Short
    Dim Rootstring As String
    
    
    
    If Protection_Product = "" Then Protection_Product = "lanriBex"
    
    ' Offset is 0 for the default product and otherwise the sum of the name's character codes, so
    ' "AB" gives 65+66 = 131. Here it only picks the direction of the first shift.
    If Protection_Product = "" Or Protection_Product = "lanriBex" Then
        Offset = 0
    Else
        For i = 1 To Len(Protection_Product)
            Offset = Offset + Asc(Mid(Protection_Product, i, 1))
        Next
    End If
    
    If Len(RegCode) < 10 Then
        Protection_CheckRegistrationCode = False
    Else
        
        SHAObject = New System.Security.Cryptography.SHA256CryptoServiceProvider
        
        If Protection_GenerateRegistrationCode(EMail) <> Left(RegCode, 10) Then
            Protection_CheckRegistrationCode = False
            
            
            Exit Function
            
            
            
        End If
        
        ' With Offset 0, an even character such as 'b' (98) at position i lowers the character ten
        ' places later by one, so 'k' becomes 'j'.
        For i = 1 To 10
            
            Tel = CShort(Asc(Mid(RegCode, i + 10, 1)))
            Tel1 = CShort(Asc(Mid(RegCode, i, 1)))
            
            If Offset = 0 Then
                If Tel1 Mod 2 = 0 Then
                    Tel = Tel - 1
                Else
                    Tel = Tel + 1
                End If
            ElseIf Tel1 Mod 2 = 0 Then
                Tel = Tel + 1
            Else
                Tel = Tel - 1
            End If
            
            RegInfo = RegInfo & Chr(Tel)
        Next
        ' The second block always raises for an even character and lowers for an odd one, whatever
        ' Offset is.
        For i = 1 To 10
            Tel = CShort(Asc(Mid(RegCode, i + 20, 1)))
            Tel1 = CShort(Asc(Mid(RegCode, i, 1)))
            
            If Tel1 Mod 2 = 0 Then
                Tel = Tel + 1
            Else
                Tel = Tel - 1
            End If
            RegInfo = RegInfo & Chr(Tel)
        Next
        
        
        Hash = New String(System.Text.Encoding.UTF8.GetChars(SHAObject.ComputeHash(System.Text.Encoding.UTF8.GetBytes(RegInfo))))
        
        
        
        If Hash <> "" Then
            Protection_CheckRegistrationCode = False
            Exit Function
        End If
        
        
        
        Protection_CheckRegistrationCode = True
        
        
        Rootstring = "Software\" & Protection_Product & "\" & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor
        RegKeys.UpdateKey(RegKeys.HKEY_LOCAL_MACHINE, Rootstring, "RegistrationCode", RegCode)
        RegKeys.UpdateKey(RegKeys.HKEY_LOCAL_MACHINE, Rootstring, "EMail", EMail)
        Protection_SharewareMode = False
        Exit Function
    End If
    
    
    Protection_CheckRegistrationCode = False
    
End Function

''' <summary>
''' Builds a 10-character code from the email, the product Offset, the major version and the minor
''' version. Characters 1 to 3 come from the email checksum, 4 and 5 from the version, and 6 to 8
''' and 10 from running sums of the characters so far. Character 9 is the divided checksum mod 50.
''' </summary>
Public Function Protection_GenerateRegistrationCode(ByVal EMail As String, Optional ByVal Minor As Integer = -1) As String
    Dim i As Integer
    Dim Checksum As Integer
    Dim Result As String
    Dim ResultTime As Integer
    Dim Offset As Integer
    
    ' A caller can pass another minor version, but the major version is always the running one.
    If Minor < 0 Then Minor = My.Application.Info.Version.Minor
    
    If Protection_Product = "" Or Protection_Product = "lanriBex" Then
        Offset = 0
    Else
        For i = 1 To Len(Protection_Product)
            Offset = Offset + Asc(Mid(Protection_Product, i, 1))
        Next
    End If


    ' Case and surrounding spaces do not change the code. For example, "ab" gives 97+98 = 195,
    ' then 195 mod 62 = 9 gives 'j', 195 mod 50 = 45 gives 'T', and 195\62 = 3 gives 'd'.
    EMail = LCase(Trim(EMail))
    For i = 1 To Len(EMail)
        Checksum = Checksum + Asc(Mid(EMail, i, 1))
    Next i
    
    
    Checksum = Checksum + Offset
    
    
    Result = Result & GetCharacter(Checksum Mod 62)
    Result = Result & GetCharacter(Checksum Mod 50)
    Checksum = Checksum \ 62
    
    Result = Result & GetCharacter(Checksum Mod 62)
    
    Result = Result & GetCharacter(My.Application.Info.Version.Major Mod 62)
    
    Result = Result & GetCharacter(Minor Mod 62)
    
    ' ResultTime is never reset, so each sum builds on the last total and every later character
    ' depends on all the earlier ones.
    For i = 1 To Len(Result)
        ResultTime = ResultTime + Asc(Mid(Result, i, 1))
    Next i
    
    Result = Result & GetCharacter(ResultTime Mod 62)
    For i = 1 To Len(Result)
        ResultTime = ResultTime + Asc(Mid(Result, i, 1))
    Next i
    Result = Result & GetCharacter(ResultTime Mod 62)
    
    For i = 1 To Len(Result)
        ResultTime = ResultTime + Asc(Mid(Result, i, 1))
    Next i
    Result = Result & GetCharacter(ResultTime Mod 62)
    
    ' Uses the checksum already divided by 62 on the line above.
    Result = Result & GetCharacter(Checksum Mod 50)
    
    For i = 1 To Len(Result)
        ResultTime = ResultTime + Asc(Mid(Result, i, 1))
    Next i
    Result = Result & GetCharacter(ResultTime Mod 62)
    
    
    Protection_GenerateRegistrationCode = Result

    

End Function

''' <summary>
''' Maps 0–25 to a–z, 26–51 to A–Z and 52–61 to 0–9, so 30 gives 'E'. Every caller passes a
''' remainder of 62 or 50 of a non-negative sum.
''' </summary>
Public Function GetCharacter(ByVal nr As Integer) As String
    If nr < 26 Then
        GetCharacter = Chr(nr + Asc("a"))
    Else
        nr = nr - 26
        If nr < 26 Then
            GetCharacter = Chr(nr + Asc("A"))
        Else
            nr = nr - 26
            If nr < 10 Then
                GetCharacter = Chr(nr + Asc("0"))
            End If
        End If
    End If
    
End Function

''' <summary>
''' The reverse of GetCharacter, taking a character code: Asc("E") = 69 gives 69-65+26 = 30. Any
''' other code returns 0.
''' </summary>
Public Function GetNumberFromChar(ByVal char_Renamed As Integer) As Integer
    
    If char_Renamed >= Asc("a") And char_Renamed <= Asc("z") Then
        GetNumberFromChar = char_Renamed - Asc("a")
    ElseIf char_Renamed >= Asc("A") And char_Renamed <= Asc("Z") Then
        GetNumberFromChar = char_Renamed - Asc("A") + 26
    ElseIf char_Renamed >= Asc("0") And char_Renamed <= Asc("9") Then
        GetNumberFromChar = char_Renamed - Asc("0") + 52
    End If
End Function

''' <summary>
''' Busy-waits on the seconds-since-midnight timer and pumps window messages, so the UI keeps
''' responding meanwhile.
''' </summary>
Public Sub Wait(ByVal seconds As Double)

   Dim start As Double
   start = Microsoft.VisualBasic.Timer

   Do While Microsoft.VisualBasic.Timer - start < seconds
       System.Windows.Forms.Application.DoEvents()
   Loop
End Sub
End Module
