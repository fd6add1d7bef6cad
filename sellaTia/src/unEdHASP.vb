''' <summary>
''' Decides whether the running program may work with full rights, either through a hardware
''' protection key or through a product-name shortcut. It fills shared module-level state used
''' elsewhere: the admin, key and edit flags, the hardware and recorded key IDs, the key type text
''' and ListOfLicencedModules. Check_HASP_HDP_KEY reads an HDP.KEY file beside the executable and
''' then probes keys through haspms32.dll with fixed password pairs. Check_HASP_HDP_KEY_by_HDP_KMSC
''' leaves those checks to HDP_KMSC.dll. Both end the same way: rights are granted only when the key
''' ID read from hardware equals the ID recorded for the program, and otherwise a message box
''' explains why. A network key is reserved at login, so the matching logout routine releases it
''' afterwards.
''' </summary>
Module unEdHASP

#Region "DB HODN POMOCI PRO RIZENI PRISTUPU"

    '------------------------------------------------------------------------
    ' ZAMEK
    '------------------------------------------------------------------------
    Private Const BasicHasp_IsHasp As Integer = 1
    ''' <summary>
    ''' Service numbers passed as the first argument of HaspFunction; each one selects the query the
    ''' key driver runs, such as key present, status, key ID, network login, logout or last status.
    ''' </summary>
    Private Const BasicHasp_HaspStatus As Integer = 5
    Private Const MemoHasp_HaspID As Integer = 6
    Private Const TimeHasp_HaspID As Integer = 78
    Private Const NetHasp_LastStatus As Integer = 40
    Private Const NetHasp_Login As Integer = 42
    Private Const NetHasp_Logout As Integer = 43
    Private Const NetHasp_HaspID As Integer = 46
    '------------------------------------------------------------------------
    Private Const HASP_WKBOY_PSW1 As Integer = 30785
    ''' <summary>
    ''' Each PSW1/PSW2 pair is a password pair for one key family. FindHaspAccordingToHdpKey
    ''' compares the pair stored in HDP.KEY against these pairs, and FindAnyHasp tries the pairs in
    ''' turn in a fixed order.
    ''' </summary>
    Private Const HASP_WKBOY_PSW2 As Integer = 12254
    '------------------------------------------------------------------------
    Private Const HASP_WMIDZ_PSW1 As Integer = 21331
    Private Const HASP_WMIDZ_PSW2 As Integer = 27143
    '------------------------------------------------------------------------
    Private Const HASP_QKMXZ_PSW1 As Integer = 1053
    Private Const HASP_QKMXZ_PSW2 As Integer = 13742
    '------------------------------------------------------------------------
    Private Const HASP_YIOIK_PSW1 As Integer = 18697
    Private Const HASP_YIOIK_PSW2 As Integer = 10629

    ''' <summary>
    ''' Debug logging switch. It is turned on only by the HASP_DEBUG command in Check_HASP_HDP_KEY,
    ''' and every write to f_HASP_DEBUG is guarded by it, so the writer is used only while that call
    ''' has it open.
    ''' </summary>
    Private bool_HASP_DEBUG As Boolean
    ''' <summary>
    ''' Log writer that is created and closed within a single Check_HASP_HDP_KEY call when debugging
    ''' is on.
    ''' </summary>
    Private f_HASP_DEBUG As System.IO.StreamWriter
    ''' <summary>
    ''' Full path of HASP_DEBUG.TXT in the application directory; the file is deleted and recreated
    ''' on each debug run.
    ''' </summary>
    Private str_HASP_DEBUG As String

    '--------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------
    ' funkce pro nový HASP a HDP_KMSC 

    Private Declare Function hk_get_num_licensis Lib "HDP_KMSC.dll" Alias "_hk_get_num_licensis@4" (path_exe As String) As Integer
    Private Declare Function hk_is_school_version Lib "HDP_KMSC.dll" Alias "_hk_is_school_version@4" (path_exe As String) As Integer
    Private Declare Function hk_ok Lib "HDP_KMSC.dll" Alias "_hk_ok@8" (path_exe As String, code As Integer) As Integer
    Private Declare Function hk_ok_get_name_id Lib "HDP_KMSC.dll" Alias "_hk_ok_get_name_id@16" (path_exe As String, code As Integer, get_name As IntPtr, ByRef get_code As Integer) As Integer
    Private Declare Function hk_ok_get_name_id_licenes Lib "HDP_KMSC.dll" Alias "_hk_ok_get_name_id_licenes@20" (path_exe As String, code As Integer, get_name As IntPtr, ByRef get_code As Integer, ByRef get_no_licences As Integer) As Integer
    Private Declare Function hk_ok_get_KEYHW_ID Lib "HDP_KMSC.dll" Alias "_hk_ok_get_KEYHW_ID@0" () As Integer
    Private Declare Function hk_login Lib "HDP_KMSC.dll" Alias "_hk_login@4" (code As Integer) As Integer
    Private Declare Function hk_logout Lib "HDP_KMSC.dll" Alias "_hk_logout@4" (code As Integer) As Integer
    '
    Private Declare Function hdp_kmsc_get_version Lib "HDP_KMSC.dll" Alias "_hdp_kmsc_get_version@0" () As IntPtr  ' string

    '-----------------------------------------------------

    ' Dostaneme z DLL jen jméno knihovny
    Private Declare Function hdp_kmsc_get_name_lib Lib "HDP_KMSC.dll" Alias "_hdp_kmsc_get_name_lib@0" () As IntPtr  'string
    '
    Friend Declare Sub HaspFunction Lib "haspms32.dll" Alias "hasp" (ByVal Service As Integer, ByVal seed As Integer, ByVal lpt As Integer, ByVal pass1 As Integer, ByVal pass2 As Integer, ByRef retcode1 As Integer, ByRef retcode2 As Integer, ByRef retcode3 As Integer, ByRef retcode4 As Integer)

    ''' <summary>
    ''' Returns 0 when a licence path succeeded and 1 when the running product's main module is not
    ''' paid for, with a message shown for each failing case. If the product name matches none of
    ''' the checked names and the module is not a school version, intResp stays 0, and the outcome
    ''' then rests only on the key ID globals already held.
    ''' </summary>
    Friend Function Check_HASP_HDP_KEY_by_HDP_KMSC(strCommand As String) As Integer
        Dim intResp As Integer = 0
        Try
            ' Cleared first so that repeated checks do not add the same modules twice.
            ListOfLicencedModules.Clear()

            Dim commandBase64 As String = String.Empty
            If strCommand.Length > 0 Then
                ' The command is compared in Base64 form of its ASCII bytes. An empty command
                ' skips encoding and is compared as an empty string.
                commandBase64 = Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes(strCommand))
            End If

            ' A matching admin command grants admin, key and edit rights without asking the key or
            ' the DLL at all.
            If String.Equals(commandBase64, "<ADMIN_CODE_BASE64>") Then
                bAdmin = True
                bHaspKey = True
                bEditMode = True
                intResp = 0
            Else
                ' Rights are reset before any check, so a failed check cannot keep a grant left
                ' over from an earlier call.
                bAdmin = False
                bHaspKey = False
                'Check first if Desire HD (without hasp)
                Dim bIsDesireWithoutHasp As Boolean = False
                ' A match on this product name registers pseudo-module -1 with one licence and
                ' needs no hardware. Both key IDs are then set to 1, so the equality test below
                ' passes.
                If ApplicationInfo.ProductName.ToUpper.Contains("DESIRE") Then
                    'zjisteni programu, do kterych programu je klic pristupny
                    AddModuleToListOfLicences(-1, "DESIRE", 1)
                    bIsDesireWithoutHasp = True
                End If
                If bIsDesireWithoutHasp Then
                    intResp = 0
                    HASP_KeyID = 1
                    HASP_HDP_KeyID = 1
                Else
                    Dim pathExe As String = Application.ExecutablePath
                    ' A school version registers module 99 and takes the key IDs, user and key
                    ' type from the DLL through FillHaspVariables.
                    If hk_is_school_version(pathExe) Then
                        intResp = 0
                        AddModuleToListOfLicences(99, UpdateLanguageOfItem("names.hasp_school_version"), 1)
                        FillHaspVariables(99)
                    Else
                        Dim payed_exe As Integer = 0
                        Dim number_licenses As Integer = 0
                        'check BraraRex 4.x
                        If ApplicationInfo.ProductName.ToUpper.Contains("BRARAREX") Then
                            ' hk_ok returns nonzero when module 30 is paid for. A return of
                            ' exactly 2 makes the code call hk_login for each of companion modules
                            ' 31, 32 and 33 before checking it.
                            payed_exe = hk_ok(pathExe, 30)
                            ' VB treats any nonzero Integer as True here, so both 1 and 2 count as
                            ' paid.
                            If payed_exe Then
                                intResp = 0
                                number_licenses = FillHaspVariables(30)
                                AddModuleToListOfLicences(30, "BraraRex 4.x", number_licenses)
                                If payed_exe = 2 Then
                                    'pro odstraneni dallense bude treba udelat primo call pro HDP.dll; v .net nelze vyvolat destruktor.
                                    hk_login(31) 'pro odstraneni dallense bude treba udelat primo call pro HDP.dll; v .net nelze zavolat destruktor.HDP_getdll(31, f);
                                End If
                                ' Each companion module that hk_ok accepts is listed with the
                                ' licence count read for module 30, not a count of its own.
                                If hk_ok(pathExe, 31) Then AddModuleToListOfLicences(31, "BOBO", number_licenses)
                                If payed_exe = 2 Then
                                    'pro odstraneni dallense bude treba udelat primo call pro HDP.dll; v .net nelze vyvolat destruktor.
                                    hk_login(32) 'pro odstraneni dallense bude treba udelat primo call pro HDP.dll; v .net nelze zavolat destruktor.HDP_getdll(32, f);
                                End If
                                If hk_ok(pathExe, 32) Then AddModuleToListOfLicences(32, "DMT", number_licenses)
                                If payed_exe = 2 Then
                                    'pro odstraneni dallense bude treba udelat primo call pro HDP.dll; v .net nelze vyvolat destruktor.
                                    hk_login(33) 'pro odstraneni dallense bude treba udelat primo call pro HDP.dll; v .net nelze zavolat destruktor.HDP_getdll(33, f);
                                End If
                                If hk_ok(pathExe, 33) Then AddModuleToListOfLicences(33, "WMS", number_licenses)
                            Else
                                intResp = 1
                            End If
                        ElseIf ApplicationInfo.ProductName.ToUpper.Contains("PAVOUK") Then
                            ' Same pattern for module 60: a paid result fills the key variables
                            ' and lists the module, and anything else yields code 1.
                            payed_exe = hk_ok(pathExe, 60)
                            If payed_exe Then
                                intResp = 0
                                number_licenses = FillHaspVariables(60)
                                AddModuleToListOfLicences(60, "PAVOUK", number_licenses)
                            Else
                                intResp = 1
                            End If
                        ElseIf ApplicationInfo.ProductName.ToUpper.Contains("PATOK") Then
                            ' Same pattern for module 61, with no companion modules.
                            payed_exe = hk_ok(pathExe, 61)
                            If payed_exe Then
                                intResp = 0
                                number_licenses = FillHaspVariables(61)
                                AddModuleToListOfLicences(61, "PATOK", number_licenses)
                            Else
                                intResp = 1
                            End If
                        End If
                    End If
                End If

                ' Code 0 still requires a hardware key ID, and that ID must equal the one recorded
                ' for the program. Code 1 shows a combined message naming the product.
                Select Case intResp
                    Case 0
                        ' HASP_KeyID of 0 means no key answered, which gives prompt 2. A nonzero
                        ' ID that differs from HASP_HDP_KeyID gives prompt 1 and leaves bHaspKey
                        ' False.
                        If HASP_KeyID > 0 Then
                            If HASP_HDP_KeyID = HASP_KeyID Then
                                bHaspKey = True
                                ' The empty Then branch keeps edit mode off for the two named
                                ' products, while every other product gets edit mode along with
                                ' key rights.
                                If ApplicationInfo.ProductName.ToUpper.Contains("PAVOUK") Or ApplicationInfo.ProductName.ToUpper.Contains("DESIRE") Then
                                Else
                                    bEditMode = True
                                End If
                            Else
                                'když není dostupný jakýkoliv hasp klíč - HDP_KeyID = 0
                                unEdMain.ShowMessageBoxAsTopmost(UpdateLanguageOfItem("message.hasp_prompt_1"), UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.None)
                            End If
                        Else
                            'když není dostupný jakýkoliv hasp klíč - HDP_KeyID = 0
                            unEdMain.ShowMessageBoxAsTopmost(UpdateLanguageOfItem("message.hasp_prompt_2"), UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.None)
                        End If

                    Case 1
                        ' The message lines are joined with a new line and a tab, and the product
                        ' name from the assembly info is appended at the end.
                        unEdMain.ShowMessageBoxAsTopmost(UpdateLanguageOfItem("message.hasp_prompt_3") & vbNewLine & vbTab & UpdateLanguageOfItem("message.hasp_prompt_2") & vbNewLine & vbTab &
                                                         UpdateLanguageOfItem("message.hasp_prompt_5") & vbNewLine & vbTab &
                                                         UpdateLanguageOfItem("message.hasp_prompt_6") & " " & My.Application.Info.ProductName,
                                                         UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.None)

                End Select
            End If

        Catch ex As Exception
            ' Any exception is logged, and the function returns whatever intResp held when the
            ' exception occurred.
            unEdMain.GlobalWriteError("unEdHASP:Check_HASP_HDP_KEY_by_HDP_KMSC", ex, "", "unEd")
        End Try
        Return intResp
    End Function

    ''' <summary>
    ''' Appends one entry to ListOfLicencedModules; duplicates are not checked.
    ''' </summary>
    Private Sub AddModuleToListOfLicences(module_code As Integer, module_name As String, no_of_licences As Integer)
        Dim modul As New structHaspKeyPrograms With {
            .ID = module_code,
            .Name = module_name,
            .PocetLicenci = no_of_licences
            }
        ListOfLicencedModules.Add(modul)
    End Sub

    ''' <summary>
    ''' Takes the hardware key ID and the recorded key ID, user, numeric ID and key type for one
    ''' module from HDP_KMSC.dll into the shared globals, and returns that module's licence count.
    ''' The library name and version strings are read into locals.
    ''' </summary>
    Private Function FillHaspVariables(module_code As Integer) As Integer
        Dim number_licenses As Integer = 0
        Try
            Dim srt_ptr As IntPtr = hdp_kmsc_get_name_lib()
            Dim dll_kmsc As String = Runtime.InteropServices.Marshal.PtrToStringAnsi(srt_ptr)
            srt_ptr = hdp_kmsc_get_version()
            Dim verze_dll_kmsc As String = Runtime.InteropServices.Marshal.PtrToStringAnsi(srt_ptr)
            'musi se vycistit po kazdem pouziti docasny pam. buffer
            HASP_KeyID = hk_ok_get_KEYHW_ID()

            ' The call returns the key type code and writes the recorded key ID into
            ' HASP_HDP_KeyID and the licence count into number_licenses through ByRef.
            Dim typ_haspu As Integer = hk_ok_get_name_id_licenes(System.Windows.Forms.Application.ExecutablePath, module_code, srt_ptr, HASP_HDP_KeyID, number_licenses)
            ' The text read from srt_ptr after the call is split on spaces and commas, and empty
            ' pieces are dropped. For example, "a user 123x" gives three pieces: piece 1 is the
            ' user and piece 2 holds the ID. Fewer than three pieces throw, and the exception is
            ' caught and logged.
            Dim atrib_array() As String = Runtime.InteropServices.Marshal.PtrToStringAnsi(srt_ptr).Split({" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
            'clear buffer and results
            HASP_HDP_uziv = atrib_array(1)

            ' If piece 2 is not a whole number, shorter prefixes are tried from longest to one
            ' character. For "123x" (length 4), n=3 gives "123", which parses to 123. If no prefix
            ' parses, TryParse leaves HASP_HDP_ID at 0.
            If Not Int32.TryParse(atrib_array(2), HASP_HDP_ID) Then
                For n = atrib_array(2).Length - 1 To 1 Step -1
                    If Int32.TryParse(atrib_array(2).Substring(0, n), HASP_HDP_ID) Then
                        Exit For
                    End If
                Next
            End If
            ' Type codes 1, 2 and 3 map to MemoHasp, NetHasp and TimeHasp. Any other code leaves
            ' HASP_Typ as it was.
            If typ_haspu = 1 Then
                HASP_Typ = "MemoHasp"
            ElseIf typ_haspu = 2 Then
                HASP_Typ = "NetHasp"
            ElseIf typ_haspu = 3 Then
                HASP_Typ = "TimeHasp"
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdHASP:FillHaspVariables", ex, "", "unEd")
        End Try
        ' Returns 0 when the DLL call was not reached because of an exception.
        Return number_licenses
    End Function

    ''' <summary>
    ''' Acts only when FillHaspVariables recorded a network key. It logs out every listed module ID
    ''' through the DLL, then replaces HASP_Typ with the logout text, so a repeated call finds no
    ''' "NetHasp" and does nothing.
    ''' </summary>
    Friend Sub LogoutNetHaspFromNetwork_by_HDP_KMSC()
        Try
            If HASP_Typ.Equals("NetHasp") Then
                If ListOfLicencedModules.Count > 0 Then
                    For i As Integer = 0 To ListOfLicencedModules.Count - 1
                        hk_logout(ListOfLicencedModules.Item(i).ID)
                    Next
                End If
                HASP_Typ = UpdateLanguageOfItem("message.hasp_logout")
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdHASP:LogoutNetHaspFromNetwork_by_HDP_KMSC", ex, "", "unEd")
        End Try
    End Sub

    '--------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------


    ' Funkce pro overeni opravneni 
    ''' <remarks>0 - OK; 
    ''' 1 - Lokálně - není k dispozici DLs driver; 
    ''' 2 - Lokální - není k dispozici Hasp; 
    ''' 3 - Přes síť - není k dispozici DLs server; 
    ''' 4 - přes síť - není k dipozici Hasp; 
    ''' 5 - není k dispozici žádný HASP klíč
    ''' 6 - HDP klíč není k dispozici na tomto HASP klíči</remarks>
    Function Check_HASP_HDP_KEY(strCommand As String) As Integer
        ' Result codes follow the remarks above. intResp starts as FindHdpKey's code; when that is
        ' nonzero, FindAnyHasp still probes keys and sets HASP_KeyID and HASP_Typ, but intResp
        ' keeps FindHdpKey's code and the Select shows that code's message. Codes 5 and 6 are
        ' assigned only inside case 0.
        Dim intResp As Integer = 0
        Dim HDP_psw1 As Integer, HDP_psw2 As Integer
        Try
            ' The debug switch is cleared on each call, so logging happens only when this call
            ' receives the HASP_DEBUG command.
            bool_HASP_DEBUG = False
            ListOfLicencedModules.Clear()
            ' A plain string comparison, unlike the Base64 comparison in the DLL variant.
            If String.Equals(strCommand, "<ADMIN_CODE>") Then
                bAdmin = True
                bHaspKey = True
                bEditMode = True
                intResp = 0
            Else
                bAdmin = False
                bHaspKey = False
                ' The debug command is matched without regard to case. It overwrites any earlier
                ' log and opens a new one with a START time stamp.
                If UCase(strCommand) = "HASP_DEBUG" Then
                    bool_HASP_DEBUG = True
                    str_HASP_DEBUG = My.Application.Info.DirectoryPath & "\HASP_DEBUG.TXT"
                    If My.Computer.FileSystem.FileExists(str_HASP_DEBUG) = True Then
                        My.Computer.FileSystem.DeleteFile(str_HASP_DEBUG)
                    End If
                    ' Encoding.Default writes the log in the system ANSI code page.
                    f_HASP_DEBUG = New System.IO.StreamWriter(str_HASP_DEBUG, False, System.Text.Encoding.Default)
                    f_HASP_DEBUG.WriteLine(String.Format("START {0}", Date.Now.ToString("f")))
                End If
                'Check first if Desire HD (without hasp)
                Dim bIsDesireWithoutHasp As Boolean = False
                If ApplicationInfo.ProductName.ToUpper.Contains("DESIRE") Then
                    'zjisteni programu, do kterych programu je klic pristupny
                    Dim moduleDesire As New structHaspKeyPrograms
                    moduleDesire.ID = -1
                    moduleDesire.Name = "DESIRE"
                    moduleDesire.PocetLicenci = 1
                    ListOfLicencedModules.Add(moduleDesire)
                    bIsDesireWithoutHasp = True
                End If
                If bIsDesireWithoutHasp Then
                    intResp = 0
                    HASP_KeyID = 1
                    HASP_HDP_KeyID = 1
                Else
                    'nejprve vyhledat, zda-li existuje HDP.key a jake flagy jsou v nem nastaveny
                    intResp = FindHdpKey(HDP_psw1, HDP_psw2)
                    ' Key probing driven by HDP.KEY needs a zero result and both passwords
                    ' nonzero. FindHdpKey returns 0 only in that case, so the password test
                    ' repeats a condition that already holds.
                    If intResp = 0 And HDP_psw1 <> 0 And HDP_psw2 <> 0 Then
                        'Existuje zaznam v HDP._KEY z Admina HASP klice - ulozeno z AdminHDP
                        If bool_HASP_DEBUG Then f_HASP_DEBUG.WriteLine(String.Format("Check_HASP_HDP_KEY: HDP.KEY=yes, HDP_psw1={0}, HDP_psw2={1}", HDP_psw1, HDP_psw2))
                        FindHaspAccordingToHdpKey(HDP_psw1, HDP_psw2)
                    Else
                        'Neexistuje HDP klic, tudiz neni z AdminHDP card nastaveno pouziti HASP klice
                        'pro ucely testovani, nutno zruseni "HDP.KEY"
                        If bool_HASP_DEBUG Then f_HASP_DEBUG.WriteLine("Check_HASP_HDP_KEY: HDP.KEY=no")
                        ' Without usable HDP.KEY passwords, every known password pair is tried in
                        ' turn.
                        FindAnyHasp()
                    End If
                End If

                Select Case intResp
                    Case 0
                        ' Same grant rule as the DLL variant. A missing key becomes code 5 and a
                        ' key ID mismatch becomes code 6, each with its own message.
                        If HASP_KeyID > 0 Then
                            If HASP_HDP_KeyID = HASP_KeyID Then
                                bHaspKey = True
                                If Not ApplicationInfo.ProductName.ToUpper.Contains("PAVOUK") AndAlso
                                   Not ApplicationInfo.ProductName.ToUpper.Contains("DESIRE") Then
                                    bEditMode = True
                                End If
                            Else
                                'když není dostupný jakýkoliv hasp klíč - HDP_KeyID = 0
                                intResp = 6
                                unEdMain.ShowMessageBoxAsTopmost(UpdateLanguageOfItem("message.hasp_prompt_1"), UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.None)
                            End If
                        Else
                            'když není dostupný jakýkoliv hasp klíč - HDP_KeyID = 0
                            intResp = 5
                            unEdMain.ShowMessageBoxAsTopmost(UpdateLanguageOfItem("message.hasp_prompt_2"), UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.None)
                        End If

                    Case 1
                        'nastala chyba pri komunikaci s HASP klicem - chybi driver
                        unEdMain.ShowMessageBoxAsTopmost(UpdateLanguageOfItem("message.hasp_prompt_5"), UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.None)

                    ' Codes 2 and 3 share one message and use a normal MessageBox rather than the
                    ' topmost helper.
                    Case 2, 3
                        'nastala chyba pri komunikaci pres sit na server s HASP klicem
                        MessageBox.Show(UpdateLanguageOfItem("message.hasp_prompt_4"), UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK)

                    Case 4
                        unEdMain.ShowMessageBoxAsTopmost(UpdateLanguageOfItem("message.hasp_prompt_6") & " " & My.Application.Info.ProductName,
                                                         UpdateLanguageOfItem("message.error"),
                                                         MessageBoxButtons.OK, MessageBoxIcon.None)
                End Select

                ' The log is closed and the switch cleared after the result messages, so the END
                ' line follows everything written during this check.
                If bool_HASP_DEBUG = True Then
                    f_HASP_DEBUG.WriteLine(String.Format("END {0}", Date.Now.ToString("f")))
                    f_HASP_DEBUG.Close()
                    f_HASP_DEBUG.Dispose()
                    bool_HASP_DEBUG = False
                End If
            End If

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdHASP:Check_HASP_HDP_KEY", ex, "", "unEd")
        End Try
        Return intResp
    End Function


    ''' <remarks>
    ''' 0 - OK,
    ''' 1 - not exist HDP.KEY
    ''' 2 - length HDP.KEY is shorter than 91 bytes
    ''' 3 - HASP login is not defined
    ''' 4 - no licence for this program
    ''' </remarks>
    Private Function FindHdpKey(ByRef HDP_psw1 As Integer, ByRef HDP_psw2 As Integer) As Integer
        ' Reads HDP.KEY as a fixed byte layout and returns 0 when the file grants the running
        ' program, 1 when there is no file, 2 when the file is shorter than 91 bytes, 3 when the
        ' passwords are missing and 4 when no matching licence record exists. Along the way it
        ' fills the user, ID, recorded key ID and ListOfLicencedModules.
        Dim intRESP As Integer = 0
        Try
            HDP_psw1 = 0
            HDP_psw2 = 0
            Dim HDP_FileName As String = My.Application.Info.DirectoryPath & "\HDP.KEY"
            Dim isSchoolVersion As Boolean
            '
            If My.Computer.FileSystem.FileExists(HDP_FileName) = False Then
                'neexistuje HDP.KEY
                intRESP = 1
            ElseIf My.Computer.FileSystem.GetFileInfo(HDP_FileName).Length < 91 Then
                ' 91 bytes covers the header and the whole first 10-byte module record, whose
                ' fields end at byte 87.
                intRESP = 2
            Else
                'existuje HDP.KEY, zjistime obsah a nasledne provedeme tomu odpovidajici vyhledani
                'HDP_KEY_UZIV_ID = Hard disc card v DHS program, pokud je nahravano z NordaLia (jinak 0)
                'HDP_KEY_KIND_ID = CKind_ID v CVSEL_KIND, pokud je prihlasen user (jinak 0)
                'user name (9-22), id (break)\t'id user pro HASP klic (34-39)(jinak 0)
                'psw1 (40-46)
                'psw2 ( (48-54)
                'model (56-58)
                Dim fil_steam As New System.IO.FileStream(HDP_FileName, IO.FileMode.Open, IO.FileAccess.Read)
                ' The whole file is read into one buffer of exactly its length, and fixed offsets
                ' are then read from that buffer.
                Dim buff(fil_steam.Length - 1) As Byte
                fil_steam.Read(buff, 0, fil_steam.Length)
                '
                fil_steam.Close()
                fil_steam.Dispose()

                ' The user name is 10 ASCII bytes from offset 9, and the ID is 4 ASCII bytes from
                ' offset 21; both are trimmed.
                HASP_HDP_uziv = System.Text.Encoding.ASCII.GetString(buff, 9, 10).Trim
                HASP_HDP_ID = System.Text.Encoding.ASCII.GetString(buff, 21, 4).Trim

                ' Passwords are little-endian Int32 values at offsets 39 and 49, and the recorded
                ' key ID is at 59. A magnitude above 32768 counts as no password; bytes FF FF 00
                ' 00 read as 65535, for example, and become 0.
                HDP_psw1 = System.BitConverter.ToInt32(buff, 39)
                If Math.Abs(HDP_psw1) > 32768 Then HDP_psw1 = 0
                HDP_psw2 = System.BitConverter.ToInt32(buff, 49)
                If Math.Abs(HDP_psw2) > 32768 Then HDP_psw2 = 0
                HASP_HDP_KeyID = System.BitConverter.ToInt32(buff, 59)

                'získání licence pro daný model programu
                '2 a více licencí pro stejný program (púro prioritizaci v hledání)
                Dim i As Integer
                isSchoolVersion = False
                ' Module records are read only when both passwords are set. The count is at offset
                ' 69, and record i starts at 79 + 10*i with the module ID first and the licence
                ' count 4 bytes later; with a count of 2, records start at 79 and 89.
                If HDP_psw1 <> 0 And HDP_psw2 <> 0 Then
                    Dim model_count As Integer = System.BitConverter.ToInt32(buff, 69)
                    Dim id_modul As Integer = 0

                    ' isSchoolVersion becomes True when a record names the running product's own
                    ' module (30, 60 or 61 under a matching product name) or module 99. Listed IDs
                    ' are added to the list and unlisted IDs are skipped.
                    For i = 0 To model_count - 1
                        id_modul = System.BitConverter.ToInt32(buff, 79 + (i * 10))
                        Dim modul As structHaspKeyPrograms
                        modul.ID = id_modul
                        Select Case id_modul
                            Case 30
                                modul.Name = "BraraRex 4.x"
                                If ApplicationInfo.ProductName.ToUpper.Contains("BRARAREX") Then
                                    isSchoolVersion = True
                                    ' For modules 30, 31, 60 and 61 the licence count is read only
                                    ' under the matching product name. Modules 32 and 33 always
                                    ' read it, and module 99 never does.
                                    modul.PocetLicenci = System.BitConverter.ToInt32(buff, 79 + (i * 10) + 4)
                                End If
                                ListOfLicencedModules.Add(modul)
                            Case 31
                                modul.Name = "BOBO"
                                If ApplicationInfo.ProductName.ToUpper.Contains("BRARAREX") Then
                                    modul.PocetLicenci = System.BitConverter.ToInt32(buff, 79 + (i * 10) + 4)
                                End If
                                ListOfLicencedModules.Add(modul)
                            Case 32
                                modul.Name = "DMT"
                                modul.PocetLicenci = System.BitConverter.ToInt32(buff, 79 + (i * 10) + 4)
                                ListOfLicencedModules.Add(modul)
                            Case 33
                                modul.Name = "WMS"
                                modul.PocetLicenci = System.BitConverter.ToInt32(buff, 79 + (i * 10) + 4)
                                ListOfLicencedModules.Add(modul)
                            Case 60
                                modul.Name = "PAVOUK"
                                If ApplicationInfo.ProductName.ToUpper.Contains("PAVOUK") Then
                                    isSchoolVersion = True
                                    modul.PocetLicenci = System.BitConverter.ToInt32(buff, 79 + (i * 10) + 4)
                                End If
                                ListOfLicencedModules.Add(modul)
                            Case 61
                                modul.Name = "PATOK"
                                If ApplicationInfo.ProductName.ToUpper.Contains("PATOK") Then
                                    isSchoolVersion = True
                                    modul.PocetLicenci = System.BitConverter.ToInt32(buff, 79 + (i * 10) + 4)
                                End If
                                ListOfLicencedModules.Add(modul)
                            Case 99
                                modul.Name = UpdateLanguageOfItem("names.hasp_school_version")
                                isSchoolVersion = True
                                ListOfLicencedModules.Add(modul)
                        End Select
                    Next
                End If

                '-------------------------------------------------------------
                'kontroly na pocet licenci a kod oprávnění modulu

                If HDP_psw1 = 0 And HDP_psw2 = 0 Then
                    'chybi HASP login
                    intRESP = 3
                ElseIf isSchoolVersion Then
                    ' A file with both passwords set returns 0 only if the loop set the flag. With
                    ' one password zero, the loop is skipped and the flag stays False, which gives
                    ' 4.
                    intRESP = 0
                Else
                    intRESP = 4
                End If
                '-------------------------------------------------------------
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdHASP:FindHdpKey", ex, "", "unEd")
        End Try
        Return intRESP
    End Function

    ''' <summary>
    ''' Probes the key family whose password pair matches the pair from HDP.KEY. HASP_Typ starts as
    ''' the "no key" text and is replaced only on success. An unknown pair probes nothing, and
    ''' HASP_KeyID keeps its prior value.
    ''' </summary>
    Private Sub FindHaspAccordingToHdpKey(HDP_psw1 As Integer, HDP_psw2 As Integer)
        Try
            Dim intRESP As Integer = 0
            HASP_Typ = UpdateLanguageOfItem("message.hasp_prompt_2")
            If bool_HASP_DEBUG Then f_HASP_DEBUG.WriteLine(String.Format("FindHaspAccordingToHdpKey: HDP_psw1={0}, HDP_psw2={1}", HDP_psw1, HDP_psw2))
            'Prvni konkretni specialni hasp klice
            If HDP_psw1 = HASP_WKBOY_PSW1 And HDP_psw2 = HASP_WKBOY_PSW2 Then
                'WKBOY's hasp
                intRESP = FindSpecificLocalHasp(MemoHasp_HaspID, HDP_psw1, HDP_psw2)
                ' Only a zero result names the key type; a failed probe leaves the "no key" text
                ' for display.
                If intRESP = 0 Then
                    HASP_Typ = "MemoHasp WKBOY"
                End If
            ElseIf HDP_psw1 = HASP_WMIDZ_PSW1 And HDP_psw2 = HASP_WMIDZ_PSW2 Then
                intRESP = FindSpecificLocalHasp(MemoHasp_HaspID, HDP_psw1, HDP_psw2)
                If intRESP = 0 Then
                    HASP_Typ = "MemoHasp WMIDZ"
                End If
            ElseIf HDP_psw1 = HASP_QKMXZ_PSW1 And HDP_psw2 = HASP_QKMXZ_PSW2 Then
                'QKMXZ's hasp
                intRESP = FindSpecificLocalHasp(TimeHasp_HaspID, HDP_psw1, HDP_psw2)
                If intRESP = 0 Then
                    HASP_Typ = "TimeHasp QKMXZ"
                End If
            ElseIf HDP_psw1 = HASP_YIOIK_PSW1 And HDP_psw2 = HASP_YIOIK_PSW2 Then
                'IYOIK's hasp
                intRESP = FindSpecificLocalHasp(MemoHasp_HaspID, HDP_psw1, HDP_psw2)
                If intRESP = 0 Then
                    HASP_Typ = "MemoHasp IYOIK"
                Else
                    ' For the last family, a failed local probe falls back to a network login with
                    ' the same passwords.
                    intRESP = FindSpecificNetworkHasp(HDP_psw1, HDP_psw2)
                    If intRESP = 0 Then
                        HASP_Typ = "NetHasp IYOIK"
                    End If
                End If
            End If
            If bool_HASP_DEBUG Then f_HASP_DEBUG.WriteLine(String.Format("FindHaspAccordingToHdpKey: resp={0}, Hasp_Typ={1}", intRESP, HASP_Typ))
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdHASP:FindHaspAccordingToHdpKey", ex, "", "unEd")
        End Try
    End Sub

    ''' <remarks>
    ''' 0 - OK,
    ''' 1 - not available hasp driver (info from file MemoHasp.sys)
    ''' 2 - not available hasp security
    ''' </remarks>
    Private Function FindSpecificLocalHasp(ServisForHaspID As Integer, HDP_psw1 As Integer, HDP_psw2 As Integer) As Integer
        ' Runs up to three HaspFunction calls with the same seed (100), port (0) and passwords. If
        ' the key is present (p1 = 1) and the status is 1 or 5, the ID service is called and its
        ' two halves are combined into HASP_KeyID. Returns 1 or 2 when the first or second step
        ' fails, leaving HASP_KeyID unchanged.
        Dim intRESP As Integer = 0
        Dim LptNum As Integer, p1 As Integer, SekP1 As Integer, SekP2 As Integer, SekP3 As Integer, SekP4 As Integer
        Try
            'zjistit, zda-li je dostupny hasp MemoHasp_HaspID
            'v seed alea = 100 je zasifrovany uzivatel, pokud je vse OK, vraci se v p1, p2 aktualni status hasp klice(inport) nebo user informace (export)
            'p3,p4 = ukazatele,2 nasl bajty
            LptNum = 100
            SekP1 = 0
            SekP2 = 0
            SekP3 = 0
            SekP4 = 0
            ' SekP1 is passed ByVal as the port and so stays 0. The answers come back in the ByRef
            ' arguments p1 and SekP2 through SekP4.
            HaspFunction(BasicHasp_IsHasp, LptNum, SekP1, HDP_psw1, HDP_psw2, p1, SekP2, SekP3, SekP4)
            If p1 = 1 Then
                'zjisteni statusu
                'In p2 is HaspStatus
                HaspFunction(BasicHasp_HaspStatus, LptNum, SekP1, HDP_psw1, HDP_psw2, p1, SekP2, SekP3, SekP4)
                ' For the ID service, p1 and SekP2 hold the low and high 16-bit halves of the key
                ' ID.
                If SekP2 = 1 OrElse SekP2 = 5 Then
                    'pro HASP: ServisForHaspID = MemoHasp_HaspID; pro NETHASP ServisForHaspID = 46; pro TimeHasp_HaspID = 78
                    'In p1, p2 is ID
                    HaspFunction(ServisForHaspID, LptNum, SekP1, HDP_psw1, HDP_psw2, p1, SekP2, SekP3, SekP4)

                    '
                    HASP_KeyID = HaspIDCompilation(p1, SekP2)
                Else
                    '"not available hasp security"
                    intRESP = 2
                End If
            Else
                '"not available hasp driver (info from file MemoHasp.sys)"
                intRESP = 1
            End If
            If bool_HASP_DEBUG Then
                f_HASP_DEBUG.WriteLine(String.Format("FindSpecificLocalHasp: p1={0}, p2={1}", p1, SekP2))
                f_HASP_DEBUG.WriteLine(String.Format("FindSpecificLocalHasp: Hasp_KeyID={0}", HASP_KeyID))
                f_HASP_DEBUG.WriteLine(String.Format("FindSpecificLocalHasp: resp={0}", intRESP))
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdHASP:FindSpecificLocalHasp", ex, "", "unEd")
        End Try
        Return intRESP
    End Function


    ''' <summary>
    ''' Funkce pro overeni zda je pristup do DB povolen
    ''' </summary>
    ''' <remarks>
    ''' 0 - OK,
    ''' 1 - not available hasp server
    ''' </remarks>
    Private Function FindSpecificNetworkHasp(HDP_psw1 As Integer, HDP_psw2 As Integer) As Integer
        ' Logs in to a network key using the first listed module ID as the licence number. Last
        ' status 0 means the login succeeded, after which the key ID halves are fetched and
        ' combined. With an empty ListOfLicencedModules nothing is probed and 0 is returned.
        Dim intResp As Integer = 0
        Try
            If ListOfLicencedModules.Count > 0 Then
                'NETHASP
                'Servisy se ridi cislem licence a davaji vysledek "0" kdyz je prav pouzit. Po pouzti se musi udelat logout a je zapocitana minuta programovy beh
                'Znamena to, ze pokud je udana licence v HDP.key a vaha hasp klic neobsahuje prislusne servisy, tak se nemuze pokracest v cinnosti.
                Dim LptNum As Integer, SekP1 As Integer
                Dim p1 As Integer, p2 As Integer, p3 As Integer, p4 As Integer, p5 As Integer, p6 As Integer
                'zatim se bere pouze prvni licence
                LptNum = 100
                SekP1 = 0
                p2 = 0
                p3 = 0
                p4 = 0
                ' Only the first module in the list is used, even when HDP.KEY listed several.
                SekP1 = ListOfLicencedModules.Item(0).ID
                If bool_HASP_DEBUG Then f_HASP_DEBUG.WriteLine(String.Format("FindSpecificNetworkHasp: LptNum={0}", SekP1))
                HaspFunction(NetHasp_Login, LptNum, SekP1, HDP_psw1, HDP_psw2, p1, p2, p3, p4)
                ' The same variable p6 receives three of the status outputs; only p5, the status
                ' code, is examined.
                HaspFunction(NetHasp_LastStatus, LptNum, SekP1, HDP_psw1, HDP_psw2, p5, p6, p6, p6)
                If bool_HASP_DEBUG Then f_HASP_DEBUG.WriteLine(String.Format("FindSpecificNetworkHasp: RetStatus={0}", p5))
                If p5 = 0 Then
                    'ziskani hodnot
                    HaspFunction(NetHasp_HaspID, LptNum, SekP1, HDP_psw1, HDP_psw2, p1, p2, p3, p4)
                    If bool_HASP_DEBUG Then f_HASP_DEBUG.WriteLine(String.Format("FindSpecificNetworkHasp: p1={0}, p2{1}", p1, p2))
                    'test statusu
                    HaspFunction(NetHasp_LastStatus, LptNum, SekP1, HDP_psw1, HDP_psw2, p5, p6, p6, p6)
                    If bool_HASP_DEBUG Then f_HASP_DEBUG.WriteLine(String.Format("FindSpecificNetworkHasp: RetStatus={0}", p5))
                    ' 
                    HASP_KeyID = HaspIDCompilation(p1, p2)
                    If bool_HASP_DEBUG Then f_HASP_DEBUG.WriteLine(String.Format("FindSpecificNetworkHasp: Hasp_KeyID={0}", HASP_KeyID))
                Else
                    'nepodarilo se rezervovat si NetHasp_LastStatus
                    '"not available hasp server"
                    HASP_Typ = UpdateLanguageOfItem("message.hasp_login_fail") & " (" & Str(p5) & ")"
                    intResp = 1
                End If
                If bool_HASP_DEBUG Then f_HASP_DEBUG.WriteLine(String.Format("FindSpecificNetworkHasp: resp={0}", intResp))
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdHASP:FindSpecificNetworkHasp", ex, "", "unEd")
        End Try
        Return intResp
    End Function

    ''' <summary>
    ''' Tries the four password pairs against local keys in a fixed order, and the first success
    ''' sets HASP_Typ. If all fail, the user is asked whether to try a network key with the last
    ''' pair, and only a Yes answer probes the network.
    ''' </summary>
    Private Sub FindAnyHasp()
        Try
            Dim intRESP As Integer = 0
            '
            'prvni pokus o nalezeni konkretniho modeloveho hasp
            intRESP = FindSpecificLocalHasp(MemoHasp_HaspID, HASP_WKBOY_PSW1, HASP_WKBOY_PSW2)
            If intRESP = 0 Then
                'WKBOY's hasp
                HASP_Typ = "MemoHasp WKBOY"
            Else
                intRESP = FindSpecificLocalHasp(MemoHasp_HaspID, HASP_WMIDZ_PSW1, HASP_WMIDZ_PSW2)
                If intRESP = 0 Then
                    HASP_Typ = "MemoHasp WMIDZ"
                Else
                    intRESP = FindSpecificLocalHasp(TimeHasp_HaspID, HASP_QKMXZ_PSW1, HASP_QKMXZ_PSW2)
                    If intRESP = 0 Then
                        'QKMXZ's hasp
                        HASP_Typ = "TimeHasp QKMXZ"
                    Else
                        intRESP = FindSpecificLocalHasp(MemoHasp_HaspID, HASP_YIOIK_PSW1, HASP_YIOIK_PSW2)
                        If intRESP = 0 Then
                            'iyyok's hasp
                            HASP_Typ = "MemoHasp IYOIK"
                        Else
                            'pokud nelze pristupne jakykoliv hasp, lze zkusit server HASP, a to pokud existuje template HASP_YIOIK_PSW1, HASP_YIOIK_PSW2
                            Dim strQuest As String = UpdateLanguageOfItem("message.hasp_no_local_find_net")
                            Dim strDefault As String = UpdateLanguageOfItem("message.hasp_prompt_2")
                            ' Both a No answer and a failed network login leave the "no key" text
                            ' in HASP_Typ.
                            If MessageBox.Show(strQuest, "HASP", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                                intRESP = FindSpecificNetworkHasp(HASP_YIOIK_PSW1, HASP_YIOIK_PSW2)
                                If intRESP = 0 Then
                                    HASP_Typ = "NetHasp IYOIK"
                                Else
                                    HASP_Typ = strDefault
                                End If
                            Else
                                HASP_Typ = strDefault
                            End If
                        End If
                    End If
                End If
            End If
            If bool_HASP_DEBUG Then f_HASP_DEBUG.WriteLine(String.Format("FindAnyHasp: resp={0}, Hasp_Typ={1}", intRESP, HASP_Typ))
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdHASP:FindAnyHasp", ex, "", "unEd")
        End Try
    End Sub

    ''' <remarks>
    '''     M:=p1+65536;
    ''' m*65536+(p2+65535)
    ''' </remarks>
    Private Function HaspIDCompilation(p1 As Integer, p2 As Integer) As Integer
        ' Joins two signed 16-bit halves into one key ID, adding 65536 to a negative low half to
        ' make it unsigned. For example, p1 = -1 and p2 = 2 give 2*65536 + 65536 - 1 = 196607, the
        ' same as 2*65536 + 65535.
        Dim HaspKeyID As Integer = 0
        Try
            If p2 < 0 Then
                If p1 < 0 Then
                    HaspKeyID = (65536 + p2) * 65536 + 65535 + p1
                Else
                    HaspKeyID = (65536 + p2) * 65536 + p1
                End If
            Else
                If p1 < 0 Then
                    HaspKeyID = (p2 * 65536) + 65536 + p1
                Else
                    HaspKeyID = (p2 * 65536) + p1
                End If
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdHASP:HaspIDCompilation", ex, "", "unEd")
        End Try
        Return HaspKeyID
    End Function

    ''' <summary>
    ''' Pokud existuje síťový hasp pro dnešní datum, tak se musí provést logout
    ''' </summary>
    Sub LogoutNetHaspFromNetwork()
        ' Acts only after a successful network login in FindAnyHasp or FindHaspAccordingToHdpKey
        ' with the last password pair. It sends logout and last-status calls with seed tmp (0) and
        ' port 60 when key rights were granted or -1 otherwise, then replaces HASP_Typ so a
        ' repeated call does nothing.
        Dim tmp As Integer, pw_1 As Integer, pw_2 As Integer, LptNum As Integer, v_P1 As Integer, v_P2 As Integer, v_p3 As Integer, v_p4 As Integer, SekP1 As Integer, SekP2 As Integer
        Try
            If HASP_Typ = "NetHasp IYOIK" Then
                pw_1 = HASP_YIOIK_PSW1
                pw_2 = HASP_YIOIK_PSW2
                If bHaspKey = True Then
                    LptNum = 60
                Else
                    LptNum = -1
                End If
                'logout
                HaspFunction(NetHasp_Logout, tmp, LptNum, pw_1, pw_2, v_P1, v_P2, v_p3, v_p4)
                'kontrola statusu
                HaspFunction(NetHasp_LastStatus, tmp, LptNum, pw_1, pw_2, SekP1, SekP2, SekP2, SekP2)
                '
                HASP_Typ = UpdateLanguageOfItem("message.hasp_logout")
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdHASP:LogoutNetHaspFromNetwork", ex, "", "unEd")
        End Try
    End Sub

#End Region


End Module
