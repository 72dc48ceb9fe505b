Imports Microsoft.Win32
Partial Public Class IniFileAccess

    ''' <summary>
    ''' Reads the activation markers K1 to K10 from the first branch, then the same markers from the
    ''' second branch, and returns one string with 13 fields separated by "--##--": ten marker
    ''' digits, the licence holder code, the registration flag and the Tester digit. Only Version
    ''' values 2 to 10 have their own section; any other value leaves the licence holder empty and
    ''' the flag False. If both branches fail, the result is Nothing.
    ''' </summary>
    Public Function Wizzard_Pruefen(ByVal Version As Integer, ByVal _RegZweig_1 As String, ByVal _RegZweig_2 As String, ByVal BereitsRegistriert As Boolean) As String
        ' The base key is opened once and shared by both branches. Every CreateSubKey and
        ' OpenSubKey call below resolves its path under LocalMachine in the registry view chosen
        ' here.
        Dim regKeys As RegistryKey = Nothing
        ' On 64-bit Windows the 64-bit view is opened explicitly, so a 32-bit process reads the
        ' same keys as a 64-bit one and is not redirected to WOW6432Node.
        If Environment.Is64BitOperatingSystem = True Then
            regKeys = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
            '32 bit
        Else : regKeys = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
        End If


        ' Each marker variable first holds the full text read from the registry. It is then
        ' replaced by the character or characters Mid cuts from it, so after its section it holds
        ' one character, or up to two for K10.
        Dim K1 As String = ""
        Dim K2 As String = ""
        Dim K3 As String = ""
        Dim K4 As String = ""
        Dim K5 As String = ""
        Dim K6 As String = ""
        Dim K7 As String = ""
        Dim K8 As String = ""
        Dim K9 As String = ""
        Dim K10 As String = ""

        ' Tester stays empty until a branch reaches its last steps, and it is only read when the
        ' result string is built from the markers.
        Dim Tester As String = ""

        ' objRm holds the subkey of whichever branch is being read. The second branch reassigns
        ' it, so code after that point works on the second branch's key and not on the first one.
        Dim objRm As RegistryKey = Nothing
        Dim AuswertungsString As String = Nothing

        ' TempWert is reused by whichever version section runs. It holds the text of that
        ' version's first N value, or "0" when the value is missing, because the default 0 passed
        ' to GetValue is turned into text.
        Dim TempWert As String = ""
        ' This flag is only ever set to True and is not reset before the second branch, so a match
        ' in either branch makes the result True.
        Dim Registriert As Boolean = False
        ' Version is a single number, so at most one of the sections 2 to 10 runs per branch.
        ' Lizenzinhaber is therefore set from one N value at most, and sections that do not run
        ' never touch it.
        Dim Lizenzinhaber As String = ""


        'Für das Erste
        Try


            ' CreateSubKey makes sure the branch exists, so OpenSubKey does not return Nothing for
            ' a new branch. Writing under LocalMachine needs elevated rights; without them this
            ' throws, and the empty Catch leaves the result Nothing.
            regKeys.CreateSubKey(_RegZweig_1)
            ' The subkey is opened writable because the steps below write default values and
            ' overwrites into it with SetValue. Every GetValue in this branch reads through this
            ' same handle.
            objRm = regKeys.OpenSubKey(_RegZweig_1, True)
            'START

            K1 = objRm.GetValue("K1", 0).ToString()
            ' The string is compared as a number, so a missing value (default 0) or a stored "0"
            ' gets the default written. A non-numeric stored value throws here, and the empty
            ' Catch ends this branch.
            If K1 = 0 Then
                ' The marker is stored as decimal text, like the N values below.
                objRm.SetValue("K1", "5897192658459", RegistryValueKind.String)
                ' Reading the value back after writing it makes K1 hold what the registry returns
                ' rather than the literal. Every later marker uses the same write-then-read step.
                K1 = objRm.GetValue("K1", 0).ToString()
            End If
            ' Mid is 1-based and keeps only the fifth character. For the text "5897192658459" it
            ' yields "1".
            K1 = Mid(K1, 5, 1)

            ' K2 gets its default written here whatever Version is. A call that completes this
            ' branch therefore leaves all ten markers present, even though at most one of them can
            ' be overwritten per call.
            K2 = objRm.GetValue("K2", 0).ToString()
            If K2 = 0 Then
                objRm.SetValue("K2", "1789842384725", RegistryValueKind.String)
                K2 = objRm.GetValue("K2", 0).ToString()
            End If


            ' Only the section whose number equals Version runs. The other nine markers take the
            ' Else path, where only their fifth character is cut from the stored text.
            If Version = 2 Then

                ' This runs on every call with BereitsRegistriert set and overwrites an existing
                ' value. The replacement differs from the default only in the fifth digit, which
                ' is the digit Mid extracts.
                If BereitsRegistriert = True Then
                    objRm.SetValue("K2", "1789242384725", RegistryValueKind.String)
                End If


                ' This re-read is needed so that the overwrite just above is reflected in the
                ' extracted digit.
                K2 = objRm.GetValue("K2", 0).ToString()

                ' For the default "1789842384725" the fifth character is "8". After the overwrite
                ' to "1789242384725" it is "2", and that digit becomes the second field of the
                ' result.
                K2 = Mid(K2, 5, 1)

                ' A missing N2_1 reads as the default 0, and its text "0" passes the numeric test
                ' below. This is how a new branch gets both N values for this version created.
                TempWert = objRm.GetValue("N2_1", 0).ToString()
                ' N2_1 and N2_2 are written together, but only when N2_1 is missing or zero. An
                ' existing N2_1 with a missing N2_2 is left as it is.
                If TempWert = 0 Then
                    objRm.SetValue("N2_1", "1286451651782694", RegistryValueKind.String)
                    objRm.SetValue("N2_2", "1286450985782694", RegistryValueKind.String)

                End If

                ' Substring is 0-based and takes characters 7 to 10. For "1286451651782694" it
                ' yields "5165". A value shorter than 10 characters throws, which ends this branch
                ' through the empty Catch.
                Lizenzinhaber = objRm.GetValue("N2_1").ToString
                Lizenzinhaber = Lizenzinhaber.Substring(6, 4)


                Dim tmpObj As Object
                Dim regtmpVal As String

                tmpObj = objRm.GetValue("N2_2")
                ' CStr keeps the check below a text comparison, unlike the numeric tests used for
                ' the markers. The stored value must match the literal character for character to
                ' set the flag.
                regtmpVal = CStr(tmpObj)

                ' Only an exact text match sets the flag. The default written for N2_2 above never
                ' matches, so a newly created branch reports False. A missing N2_2 becomes
                ' Nothing, which does not match either.
                If regtmpVal = "1286451985782694" Then
                    Registriert = True
                End If

            Else
                ' Outside its own version, each marker keeps the fifth digit of whatever value is
                ' stored, without applying the BereitsRegistriert overwrite.
                K2 = Mid(K2, 5, 1)
            End If


            ' K3 follows the same steps as K2: its default is written when the value is missing or
            ' zero, and it is read back before any Version check.
            K3 = objRm.GetValue("K3", 0).ToString()
            If K3 = 0 Then
                objRm.SetValue("K3", "4546976713458", RegistryValueKind.String)
                K3 = objRm.GetValue("K3", 0).ToString()
            End If


            ' This section follows the same pattern as Version 2, using K3, N3_1 and N3_2. All
            ' later version sections repeat it with their own names.
            If Version = 3 Then

                ' With BereitsRegistriert set, the fifth character of K3 changes from "9" in
                ' "4546976713458" to "3" in "4546376713458".
                If BereitsRegistriert = True Then
                    objRm.SetValue("K3", "4546376713458", RegistryValueKind.String)
                End If
                K3 = objRm.GetValue("K3", 0).ToString()
                K3 = Mid(K3, 5, 1)

                TempWert = objRm.GetValue("N3_1", 0).ToString()
                If TempWert = 0 Then
                    objRm.SetValue("N3_1", "1286451652782694", RegistryValueKind.String)
                    objRm.SetValue("N3_2", "1286450985782694", RegistryValueKind.String)
                End If

                Lizenzinhaber = objRm.GetValue("N3_1").ToString
                ' For the default N3_1 "1286451652782694", the 0-based indices 6 to 9 give "1652".
                ' The Version 2 default "1286451651782694" gives "1651" the same way.
                Lizenzinhaber = Lizenzinhaber.Substring(6, 4)

                Dim tmpObj As Object
                Dim regtmpVal As String

                tmpObj = objRm.GetValue("N3_2")
                regtmpVal = CStr(tmpObj)

                If regtmpVal = "1286451985782694" Then
                    Registriert = True
                End If

            Else
                ' With the default K3 text this keeps "9", the fifth character of "4546976713458".
                K3 = Mid(K3, 5, 1)
            End If


            K4 = objRm.GetValue("K4", 0).ToString()
            If K4 = 0 Then
                objRm.SetValue("K4", "6451765113574", RegistryValueKind.String)
                K4 = objRm.GetValue("K4", 0).ToString()
            End If

            If Version = 4 Then

                If BereitsRegistriert = True Then
                    ' With BereitsRegistriert set, the fifth character of K4 changes from "7" in
                    ' "6451765113574" to "4" in "6451465113574".
                    objRm.SetValue("K4", "6451465113574", RegistryValueKind.String)
                End If


                K4 = objRm.GetValue("K4", 0).ToString()
                K4 = Mid(K4, 5, 1)

                TempWert = objRm.GetValue("N4_1", 0).ToString()
                If TempWert = 0 Then
                    objRm.SetValue("N4_1", "1286451653782694", RegistryValueKind.String)
                    objRm.SetValue("N4_2", "1286450985782694", RegistryValueKind.String)
                End If

                Lizenzinhaber = objRm.GetValue("N4_1").ToString
                ' For the default N4_1 "1286451653782694", indices 6 to 9 give "1653".
                Lizenzinhaber = Lizenzinhaber.Substring(6, 4)

                Dim tmpObj As Object
                Dim regtmpVal As String

                tmpObj = objRm.GetValue("N4_2")
                regtmpVal = CStr(tmpObj)

                If regtmpVal = "1286451985782694" Then
                    Registriert = True
                End If

            Else
                ' With the default K4 text this keeps "7".
                K4 = Mid(K4, 5, 1)
            End If


            K5 = objRm.GetValue("K5", 0).ToString()
            ' This test converts the stored text to a number before comparing, so a stored "00"
            ' also counts as zero and gets the default written over it.
            If K5 = 0 Then

                objRm.SetValue("K5", "8412321412452", RegistryValueKind.String)
                K5 = objRm.GetValue("K5", 0).ToString()

            End If


            If Version = 5 Then

                If BereitsRegistriert = True Then
                    ' With BereitsRegistriert set, the fifth character of K5 changes from "3" in
                    ' "8412321412452" to "5" in "8412521412452".
                    objRm.SetValue("K5", "8412521412452", RegistryValueKind.String)
                End If

                K5 = objRm.GetValue("K5", 0).ToString()
                K5 = Mid(K5, 5, 1)

                TempWert = objRm.GetValue("N5_1", 0).ToString()
                If TempWert = 0 Then
                    objRm.SetValue("N5_1", "1286451654782694", RegistryValueKind.String)
                    objRm.SetValue("N5_2", "1286450985782694", RegistryValueKind.String)
                End If

                Lizenzinhaber = objRm.GetValue("N5_1").ToString
                ' For the default N5_1 "1286451654782694", indices 6 to 9 give "1654".
                Lizenzinhaber = Lizenzinhaber.Substring(6, 4)


                Dim tmpObj As Object
                Dim regtmpVal As String

                tmpObj = objRm.GetValue("N5_2")
                regtmpVal = CStr(tmpObj)

                If regtmpVal = "1286451985782694" Then
                    Registriert = True
                End If

            Else
                ' With the default K5 text this keeps "3".
                K5 = Mid(K5, 5, 1)
            End If


            K6 = objRm.GetValue("K6", 0).ToString()
            ' Each marker is read, defaulted and cut before the next one. A throw at this point
            ' leaves K6 to K10 unprocessed, and in the first branch the result is still Nothing.
            If K6 = 0 Then
                objRm.SetValue("K6", "4512445195135", RegistryValueKind.String)
                K6 = objRm.GetValue("K6", 0).ToString()
            End If


            If Version = 6 Then

                If BereitsRegistriert = True Then
                    ' With BereitsRegistriert set, the fifth character of K6 changes from "4" in
                    ' "4512445195135" to "6" in "4512645195135".
                    objRm.SetValue("K6", "4512645195135", RegistryValueKind.String)
                End If


                K6 = objRm.GetValue("K6", 0).ToString()
                K6 = Mid(K6, 5, 1)

                TempWert = objRm.GetValue("N6_1", 0).ToString()
                If TempWert = 0 Then
                    objRm.SetValue("N6_1", "1286451655782694", RegistryValueKind.String)
                    objRm.SetValue("N6_2", "1286450985782694", RegistryValueKind.String)
                End If

                Lizenzinhaber = objRm.GetValue("N6_1").ToString
                ' For the default N6_1 "1286451655782694", indices 6 to 9 give "1655".
                Lizenzinhaber = Lizenzinhaber.Substring(6, 4)


                Dim tmpObj As Object
                Dim regtmpVal As String

                tmpObj = objRm.GetValue("N6_2")
                regtmpVal = CStr(tmpObj)

                If regtmpVal = "1286451985782694" Then
                    Registriert = True
                End If

            Else
                ' With the default K6 text this keeps "4".
                K6 = Mid(K6, 5, 1)
            End If


            K7 = objRm.GetValue("K7", 0).ToString()
            If K7 = 0 Then

                objRm.SetValue("K7", "1942165742313", RegistryValueKind.String)
                K7 = objRm.GetValue("K7", 0).ToString()

            End If

            If Version = 7 Then

                If BereitsRegistriert = True Then
                    ' With BereitsRegistriert set, the fifth character of K7 changes from "1" in
                    ' "1942165742313" to "7" in "1942765742313".
                    objRm.SetValue("K7", "1942765742313", RegistryValueKind.String)
                End If

                K7 = objRm.GetValue("K7", 0).ToString()
                K7 = Mid(K7, 5, 1)


                TempWert = objRm.GetValue("N7_1", 0).ToString()
                If TempWert = 0 Then
                    objRm.SetValue("N7_1", "1286451656782694", RegistryValueKind.String)
                    objRm.SetValue("N7_2", "1286450985782694", RegistryValueKind.String)
                End If

                Lizenzinhaber = objRm.GetValue("N7_1").ToString
                ' For the default N7_1 "1286451656782694", indices 6 to 9 give "1656".
                Lizenzinhaber = Lizenzinhaber.Substring(6, 4)


                Dim tmpObj As Object
                Dim regtmpVal As String

                tmpObj = objRm.GetValue("N7_2")
                regtmpVal = CStr(tmpObj)

                If regtmpVal = "1286451985782694" Then
                    Registriert = True
                End If

            Else
                ' With the default K7 text this keeps "1".
                K7 = Mid(K7, 5, 1)
            End If



            K8 = objRm.GetValue("K8", 0).ToString()
            If K8 = 0 Then

                ' K8 to K10 have 14-digit defaults, but only the fifth character reaches the
                ' result, or the fifth and sixth for K10. Mid returns fewer characters instead of
                ' throwing when the stored text is shorter.
                objRm.SetValue("K8", "94522154621090", RegistryValueKind.String)
                K8 = objRm.GetValue("K8", 0).ToString()

            End If

            If Version = 8 Then

                If BereitsRegistriert = True Then
                    ' With BereitsRegistriert set, the fifth character of K8 changes from "2" in
                    ' "94522154621090" to "8" in "94528154621090".
                    objRm.SetValue("K8", "94528154621090", RegistryValueKind.String)
                End If

                K8 = objRm.GetValue("K8", 0).ToString()
                K8 = Mid(K8, 5, 1)

                TempWert = objRm.GetValue("N8_1", 0).ToString()
                If TempWert = 0 Then
                    objRm.SetValue("N8_1", "1286451657782694", RegistryValueKind.String)
                    objRm.SetValue("N8_2", "1286450985782694", RegistryValueKind.String)
                End If

                Lizenzinhaber = objRm.GetValue("N8_1").ToString
                ' For the default N8_1 "1286451657782694", indices 6 to 9 give "1657".
                Lizenzinhaber = Lizenzinhaber.Substring(6, 4)


                Dim tmpObj As Object
                Dim regtmpVal As String

                tmpObj = objRm.GetValue("N8_2")
                regtmpVal = CStr(tmpObj)

                If regtmpVal = "1286451985782694" Then
                    Registriert = True
                End If

            Else
                ' With the default K8 text this keeps "2".
                K8 = Mid(K8, 5, 1)
            End If


            K9 = objRm.GetValue("K9", 0).ToString()
            If K9 = 0 Then

                objRm.SetValue("K9", "65842154154534", RegistryValueKind.String)
                K9 = objRm.GetValue("K9", 0).ToString()

            End If

            If Version = 9 Then

                If BereitsRegistriert = True Then
                    ' With BereitsRegistriert set, the fifth character of K9 changes from "2" in
                    ' "65842154154534" to "9" in "65849154154534".
                    objRm.SetValue("K9", "65849154154534", RegistryValueKind.String)
                End If

                K9 = objRm.GetValue("K9", 0).ToString()
                K9 = Mid(K9, 5, 1)

                TempWert = objRm.GetValue("N9_1", 0).ToString()
                If TempWert = 0 Then
                    objRm.SetValue("N9_1", "1286451658782694", RegistryValueKind.String)
                    objRm.SetValue("N9_2", "1286450985782694", RegistryValueKind.String)
                End If


                Lizenzinhaber = objRm.GetValue("N9_1").ToString
                ' For the default N9_1 "1286451658782694", indices 6 to 9 give "1658".
                Lizenzinhaber = Lizenzinhaber.Substring(6, 4)


                Dim tmpObj As Object
                Dim regtmpVal As String

                tmpObj = objRm.GetValue("N9_2")
                regtmpVal = CStr(tmpObj)

                If regtmpVal = "1286451985782694" Then
                    Registriert = True
                End If

            Else
                ' With the default K9 text this keeps "2".
                K9 = Mid(K9, 5, 1)
            End If


            K10 = objRm.GetValue("K10", 0).ToString()
            If K10 = 0 Then

                objRm.SetValue("K10", "98520216543521", RegistryValueKind.String)
                K10 = objRm.GetValue("K10", 0).ToString()

            End If


            ' With Version 10, this section cuts K10 to one character before the two-character Mid
            ' further down.
            If Version = 10 Then

                If BereitsRegistriert = True Then
                    ' With BereitsRegistriert set, the fifth character of K10 changes from "0" in
                    ' "98520216543521" to "1" in "98521016543521".
                    objRm.SetValue("K10", "98521016543521", RegistryValueKind.String)
                End If

                K10 = objRm.GetValue("K10", 0).ToString()
                K10 = Mid(K10, 5, 1)

                TempWert = objRm.GetValue("N10_1", 0).ToString()
                If TempWert = 0 Then
                    objRm.SetValue("N10_1", "1286451659782694", RegistryValueKind.String)
                    objRm.SetValue("N10_2", "1286450985782694", RegistryValueKind.String)
                End If

                Lizenzinhaber = objRm.GetValue("N10_1").ToString
                ' For the default N10_1 "1286451659782694", indices 6 to 9 give "1659".
                Lizenzinhaber = Lizenzinhaber.Substring(6, 4)

                Dim tmpObj As Object
                Dim regtmpVal As String

                tmpObj = objRm.GetValue("N10_2")
                regtmpVal = CStr(tmpObj)

                If regtmpVal = "1286451985782694" Then
                    Registriert = True
                End If

            End If

            ' Unlike the other markers, K10 keeps two characters. When Version is not 10,
            ' "98520216543521" gives "02".
            K10 = Mid(K10, 5, 2)

            ' Tester records which branch produced the string: "1" for the first, "2" for the
            ' second.
            Tester = CType(1, String)


            ' The string is only assigned after every step has succeeded, so a branch that fails
            ' partway does not replace an earlier result. The Boolean is concatenated as "True" or
            ' "False".
            AuswertungsString = K1 & "--##--" & K2 & "--##--" & K3 & "--##--" & K4 & "--##--" & K5 & "--##--" & K6 & "--##--" & K7 & "--##--" & K8 & "--##--" & K9 & "--##--" & K10 & "--##--" & Lizenzinhaber & "--##--" & Registriert & "--##--" & Tester


        Catch
        End Try


        ' The second branch repeats the same reads. If it completes, its string replaces the one
        ' from the first branch. If it throws, the first branch's string is returned unchanged.
        ' The marker variables may still hold partly overwritten values, but they are not used
        ' after this point.
        Try

            'Für das Zweite

            regKeys.CreateSubKey(_RegZweig_2)
            ' Lizenzinhaber is not cleared before this branch. When no version section completes
            ' here, it keeps whatever the first branch set, while K1 to K10 are all read again and
            ' cut from this branch's values.
            objRm = regKeys.OpenSubKey(_RegZweig_2, False)
            'START

            K1 = objRm.GetValue("K1", 0).ToString()
            If K1 = 0 Then
                objRm.SetValue("K1", "5897192658459", RegistryValueKind.String)
                K1 = objRm.GetValue("K1", 0).ToString()
            End If
            ' The cut is the same as in the first branch, so the default text "5897192658459"
            ' gives "1" here too.
            K1 = Mid(K1, 5, 1)

            K2 = objRm.GetValue("K2", 0).ToString()
            If K2 = 0 Then
                objRm.SetValue("K2", "1789842384725", RegistryValueKind.String)
                K2 = objRm.GetValue("K2", 0).ToString()
            End If


            ' Version selects the same section as in the first branch, so both branches read the N
            ' values of the same version.
            If Version = 2 Then

                If BereitsRegistriert = True Then
                    objRm.SetValue("K2", "1789242384725", RegistryValueKind.String)
                End If


                K2 = objRm.GetValue("K2", 0).ToString()

                K2 = Mid(K2, 5, 1)

                TempWert = objRm.GetValue("N2_1", 0).ToString()
                If TempWert = 0 Then
                    objRm.SetValue("N2_1", "1286451651782694", RegistryValueKind.String)
                    objRm.SetValue("N2_2", "1286450985782694", RegistryValueKind.String)

                End If

                Lizenzinhaber = objRm.GetValue("N2_1").ToString
                Lizenzinhaber = Lizenzinhaber.Substring(6, 4)


                Dim tmpObj As Object
                Dim regtmpVal As String

                tmpObj = objRm.GetValue("N2_2")
                regtmpVal = CStr(tmpObj)

                If regtmpVal = "1286451985782694" Then
                    Registriert = True
                End If

            Else
                K2 = Mid(K2, 5, 1)
            End If


            K3 = objRm.GetValue("K3", 0).ToString()
            If K3 = 0 Then
                objRm.SetValue("K3", "4546976713458", RegistryValueKind.String)
                K3 = objRm.GetValue("K3", 0).ToString()
            End If


            If Version = 3 Then

                If BereitsRegistriert = True Then
                    objRm.SetValue("K3", "4546376713458", RegistryValueKind.String)
                End If

                K3 = objRm.GetValue("K3", 0).ToString()
                K3 = Mid(K3, 5, 1)


                TempWert = objRm.GetValue("N3_1", 0).ToString()
                If TempWert = 0 Then
                    objRm.SetValue("N3_1", "1286451652782694", RegistryValueKind.String)
                    objRm.SetValue("N3_2", "1286450985782694", RegistryValueKind.String)
                End If

                Lizenzinhaber = objRm.GetValue("N3_1").ToString
                ' A shorter N3_1 throws here, which ends this branch and leaves the first branch's
                ' string as the result.
                Lizenzinhaber = Lizenzinhaber.Substring(6, 4)

                Dim tmpObj As Object
                Dim regtmpVal As String

                tmpObj = objRm.GetValue("N3_2")
                regtmpVal = CStr(tmpObj)

                If regtmpVal = "1286451985782694" Then
                    Registriert = True
                End If


            Else
                K3 = Mid(K3, 5, 1)
            End If


            K4 = objRm.GetValue("K4", 0).ToString()
            If K4 = 0 Then
                objRm.SetValue("K4", "6451765113574", RegistryValueKind.String)
                K4 = objRm.GetValue("K4", 0).ToString()
            End If

            If Version = 4 Then

                If BereitsRegistriert = True Then
                    objRm.SetValue("K4", "6451465113574", RegistryValueKind.String)
                End If


                K4 = objRm.GetValue("K4", 0).ToString()
                K4 = Mid(K4, 5, 1)

                TempWert = objRm.GetValue("N4_1", 0).ToString()
                If TempWert = 0 Then
                    objRm.SetValue("N4_1", "1286451653782694", RegistryValueKind.String)
                    objRm.SetValue("N4_2", "1286450985782694", RegistryValueKind.String)
                End If

                Lizenzinhaber = objRm.GetValue("N4_1").ToString
                Lizenzinhaber = Lizenzinhaber.Substring(6, 4)


                Dim tmpObj As Object
                Dim regtmpVal As String

                tmpObj = objRm.GetValue("N4_2")
                regtmpVal = CStr(tmpObj)

                If regtmpVal = "1286451985782694" Then
                    Registriert = True
                End If

            Else
                K4 = Mid(K4, 5, 1)
            End If


            K5 = objRm.GetValue("K5", 0).ToString()
            If K5 = 0 Then

                objRm.SetValue("K5", "8412321412452", RegistryValueKind.String)
                K5 = objRm.GetValue("K5", 0).ToString()

            End If


            If Version = 5 Then

                If BereitsRegistriert = True Then
                    objRm.SetValue("K5", "8412521412452", RegistryValueKind.String)
                End If

                K5 = objRm.GetValue("K5", 0).ToString()
                K5 = Mid(K5, 5, 1)

                TempWert = objRm.GetValue("N5_1", 0).ToString()
                If TempWert = 0 Then
                    objRm.SetValue("N5_1", "1286451654782694", RegistryValueKind.String)
                    objRm.SetValue("N5_2", "1286450985782694", RegistryValueKind.String)
                End If

                Lizenzinhaber = objRm.GetValue("N5_1").ToString
                Lizenzinhaber = Lizenzinhaber.Substring(6, 4)


                Dim tmpObj As Object
                Dim regtmpVal As String

                tmpObj = objRm.GetValue("N5_2")
                regtmpVal = CStr(tmpObj)

                If regtmpVal = "1286451985782694" Then
                    Registriert = True
                End If

            Else
                K5 = Mid(K5, 5, 1)
            End If


            ' A throw anywhere in this branch leaves Tester and AuswertungsString as the first
            ' branch set them, because both are assigned only after the last marker has been
            ' processed.
            K6 = objRm.GetValue("K6", 0).ToString()
            If K6 = 0 Then
                objRm.SetValue("K6", "4512445195135", RegistryValueKind.String)
                K6 = objRm.GetValue("K6", 0).ToString()
            End If


            If Version = 6 Then

                If BereitsRegistriert = True Then
                    objRm.SetValue("K6", "4512645195135", RegistryValueKind.String)
                End If

                K6 = objRm.GetValue("K6", 0).ToString()
                K6 = Mid(K6, 5, 1)

                TempWert = objRm.GetValue("N6_1", 0).ToString()
                If TempWert = 0 Then
                    objRm.SetValue("N6_1", "1286451655782694", RegistryValueKind.String)
                    objRm.SetValue("N6_2", "1286450985782694", RegistryValueKind.String)
                End If

                Lizenzinhaber = objRm.GetValue("N6_1").ToString
                Lizenzinhaber = Lizenzinhaber.Substring(6, 4)

                Dim tmpObj As Object
                Dim regtmpVal As String

                tmpObj = objRm.GetValue("N6_2")
                regtmpVal = CStr(tmpObj)

                If regtmpVal = "1286451985782694" Then
                    Registriert = True
                End If

            Else
                K6 = Mid(K6, 5, 1)
            End If


            K7 = objRm.GetValue("K7", 0).ToString()
            If K7 = 0 Then

                objRm.SetValue("K7", "1942165742313", RegistryValueKind.String)
                K7 = objRm.GetValue("K7", 0).ToString()

            End If

            If Version = 7 Then

                If BereitsRegistriert = True Then
                    objRm.SetValue("K7", "1942765742313", RegistryValueKind.String)
                End If

                K7 = objRm.GetValue("K7", 0).ToString()
                K7 = Mid(K7, 5, 1)

                TempWert = objRm.GetValue("N7_1", 0).ToString()
                If TempWert = 0 Then
                    objRm.SetValue("N7_1", "1286451656782694", RegistryValueKind.String)
                    objRm.SetValue("N7_2", "1286450985782694", RegistryValueKind.String)
                End If

                Lizenzinhaber = objRm.GetValue("N7_1").ToString
                Lizenzinhaber = Lizenzinhaber.Substring(6, 4)


                Dim tmpObj As Object
                Dim regtmpVal As String

                tmpObj = objRm.GetValue("N7_2")
                regtmpVal = CStr(tmpObj)

                If regtmpVal = "1286451985782694" Then
                    Registriert = True
                End If

            Else
                K7 = Mid(K7, 5, 1)
            End If



            ' K8 is read from this branch's key whatever value it held in the first branch, so the
            ' two branches can report different digits for the same marker.
            K8 = objRm.GetValue("K8", 0).ToString()
            If K8 = 0 Then

                objRm.SetValue("K8", "94522154621090", RegistryValueKind.String)
                K8 = objRm.GetValue("K8", 0).ToString()

            End If

            If Version = 8 Then

                If BereitsRegistriert = True Then
                    objRm.SetValue("K8", "94528154621090", RegistryValueKind.String)
                End If

                K8 = objRm.GetValue("K8", 0).ToString()
                K8 = Mid(K8, 5, 1)

                TempWert = objRm.GetValue("N8_1", 0).ToString()
                If TempWert = 0 Then
                    objRm.SetValue("N8_1", "1286451657782694", RegistryValueKind.String)
                    objRm.SetValue("N8_2", "1286450985782694", RegistryValueKind.String)
                End If

                Lizenzinhaber = objRm.GetValue("N8_1").ToString
                Lizenzinhaber = Lizenzinhaber.Substring(6, 4)


                Dim tmpObj As Object
                Dim regtmpVal As String

                tmpObj = objRm.GetValue("N8_2")
                regtmpVal = CStr(tmpObj)

                If regtmpVal = "1286451985782694" Then
                    Registriert = True
                End If

            Else
                K8 = Mid(K8, 5, 1)
            End If


            K9 = objRm.GetValue("K9", 0).ToString()
            If K9 = 0 Then

                objRm.SetValue("K9", "65842154154534", RegistryValueKind.String)
                K9 = objRm.GetValue("K9", 0).ToString()

            End If

            If Version = 9 Then

                If BereitsRegistriert = True Then
                    objRm.SetValue("K9", "65849154154534", RegistryValueKind.String)
                End If

                K9 = objRm.GetValue("K9", 0).ToString()
                K9 = Mid(K9, 5, 1)


                TempWert = objRm.GetValue("N9_1", 0).ToString()
                If TempWert = 0 Then
                    objRm.SetValue("N9_1", "1286451658782694", RegistryValueKind.String)
                    objRm.SetValue("N9_2", "1286450985782694", RegistryValueKind.String)
                End If

                Lizenzinhaber = objRm.GetValue("N9_1").ToString
                Lizenzinhaber = Lizenzinhaber.Substring(6, 4)

                Dim tmpObj As Object
                Dim regtmpVal As String

                tmpObj = objRm.GetValue("N9_2")
                regtmpVal = CStr(tmpObj)

                If regtmpVal = "1286451985782694" Then
                    Registriert = True
                End If

            Else
                K9 = Mid(K9, 5, 1)
            End If


            ' K10 is the last marker read. After it, only the final cut and the Tester assignment
            ' remain before the string is built.
            K10 = objRm.GetValue("K10", 0).ToString()
            If K10 = 0 Then

                objRm.SetValue("K10", "98520216543521", RegistryValueKind.String)
                K10 = objRm.GetValue("K10", 0).ToString()

            End If

            If Version = 10 Then

                If BereitsRegistriert = True Then
                    objRm.SetValue("K10", "98521016543521", RegistryValueKind.String)
                End If

                K10 = objRm.GetValue("K10", 0).ToString()
                K10 = Mid(K10, 5, 1)


                TempWert = objRm.GetValue("N10_1", 0).ToString()
                If TempWert = 0 Then
                    objRm.SetValue("N10_1", "1286451659782694", RegistryValueKind.String)
                    objRm.SetValue("N10_2", "1286450985782694", RegistryValueKind.String)
                End If

                Lizenzinhaber = objRm.GetValue("N10_1").ToString
                Lizenzinhaber = Lizenzinhaber.Substring(6, 4)

                Dim tmpObj As Object
                Dim regtmpVal As String

                tmpObj = objRm.GetValue("N10_2")
                regtmpVal = CStr(tmpObj)

                If regtmpVal = "1286451985782694" Then
                    Registriert = True
                End If

            End If

            ' For the default "98520216543521" this gives "02", the same as in the first branch.
            K10 = Mid(K10, 5, 2)

            ' CType turns 2 into the text "2". It becomes the last field and marks this branch as
            ' the source of the returned string.
            Tester = CType(2, String)

            ' This is built exactly like the first string, so callers can split both results the
            ' same way.
            AuswertungsString = K1 & "--##--" & K2 & "--##--" & K3 & "--##--" & K4 & "--##--" & K5 & "--##--" & K6 & "--##--" & K7 & "--##--" & K8 & "--##--" & K9 & "--##--" & K10 & "--##--" & Lizenzinhaber & "--##--" & Registriert & "--##--" & Tester


        Catch

        End Try

        ' This returns Nothing if neither branch reached its final assignment.
        Return AuswertungsString

    End Function


End Class
