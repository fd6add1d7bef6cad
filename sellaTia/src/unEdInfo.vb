' Reads details of the machine through WMI and the registry and returns each one as a string. Most
' functions run a WQL select over one WMI class with ManagementObjectSearcher and keep one
' property of the last instance enumerated, so an empty result set gives an empty string. The
' per-drive functions instead bind a single Win32_LogicalDisk instance by its key path. The .NET
' Framework part first maps the v4 Full Release value to a version label and, only if that gives
' nothing, scans the NDP registry tree for the highest three-part Version string. No module-level
' state exists, so the functions can be called on their own in any order.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Management
Imports Microsoft.Win32

Module unEdInfo

#Region "OperatingSystemInfo"

    Friend Function GetOperatingSystemInfo_Name() As String
        Dim ostring As String = String.Empty
        Dim o_query As SelectQuery = New SelectQuery("Win32_OperatingSystem")
        Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher(o_query)

        ' Each pass overwrites ostring rather than appending, so with several instances the last
        ' one enumerated wins; a property whose value is Nothing makes ToString throw a
        ' NullReferenceException.
        For Each o As ManagementObject In searcher.Get()
            ostring = o("name").ToString
        Next

        Return ostring
    End Function

    Friend Function GetOperatingSystemInfo_Version() As String
        Dim ostring As String = String.Empty
        Dim o_query As SelectQuery = New SelectQuery("Win32_OperatingSystem")
        Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher(o_query)

        For Each o As ManagementObject In searcher.Get()
            ostring = o("version").ToString
        Next

        Return ostring
    End Function

    Friend Function GetOperatingSystemInfo_ComputerName() As String
        Dim ostring As String = String.Empty
        Dim o_query As SelectQuery = New SelectQuery("Win32_OperatingSystem")
        Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher(o_query)

        For Each o As ManagementObject In searcher.Get()
            ostring = o("csname").ToString
        Next

        Return ostring
    End Function

    Friend Function GetOperatingSystemInfo_WindowsDirectory() As String
        Dim ostring As String = String.Empty
        Dim o_query As SelectQuery = New SelectQuery("Win32_OperatingSystem")
        Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher(o_query)

        For Each o As ManagementObject In searcher.Get()
            ostring = o("windowsdirectory").ToString
        Next

        Return ostring
    End Function

#End Region

#Region "ComputerSystemInfo"

    ''' <summary>
    ''' Same pattern as the operating system functions, but over Win32_ComputerSystem, which
    ''' normally yields one instance per machine.
    ''' </summary>
    Friend Function GetComputerSystemInfo_Domain() As String
        Dim ostring As String = String.Empty
        Dim o_query As SelectQuery = New SelectQuery("Win32_ComputerSystem")
        Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher(o_query)

        For Each o As ManagementObject In searcher.Get()
            ostring = o("domain").ToString
        Next

        Return ostring
    End Function

    ''' <summary>
    ''' The role comes back as its numeric value converted to text; nothing in this module maps it
    ''' to a name.
    ''' </summary>
    Friend Function GetComputerSystemInfo_DomainRole() As String
        Dim ostring As String = String.Empty
        Dim o_query As SelectQuery = New SelectQuery("Win32_ComputerSystem")
        Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher(o_query)

        For Each o As ManagementObject In searcher.Get()
            ostring = o("domainrole").ToString
        Next

        Return ostring
    End Function

    Friend Function GetComputerSystemInfo_SystemType() As String
        Dim ostring As String = String.Empty
        Dim o_query As SelectQuery = New SelectQuery("Win32_ComputerSystem")
        Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher(o_query)

        For Each o As ManagementObject In searcher.Get()
            ostring = o("systemtype").ToString
        Next

        Return ostring
    End Function

    Friend Function GetComputerSystemInfo_Manufacturer() As String
        Dim ostring As String = String.Empty
        Dim o_query As SelectQuery = New SelectQuery("Win32_ComputerSystem")
        Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher(o_query)

        For Each o As ManagementObject In searcher.Get()
            ostring = o("manufacturer").ToString
        Next

        Return ostring
    End Function

    Friend Function GetComputerSystemInfo_Model() As String
        Dim ostring As String = String.Empty
        Dim o_query As SelectQuery = New SelectQuery("Win32_ComputerSystem")
        Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher(o_query)

        For Each o As ManagementObject In searcher.Get()
            ostring = o("model").ToString
        Next

        Return ostring
    End Function

    Friend Function GetComputerSystemInfo_NumberOfProcessors() As String
        Dim ostring As String = String.Empty
        Dim o_query As SelectQuery = New SelectQuery("Win32_ComputerSystem")
        Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher(o_query)

        For Each o As ManagementObject In searcher.Get()
            ostring = o("numberofprocessors").ToString
        Next

        Return ostring
    End Function

    ''' <summary>
    ''' The value is returned as the raw number text, with no unit conversion or formatting.
    ''' </summary>
    Friend Function GetComputerSystemInfo_TotalPhysicalMemory() As String
        Dim ostring As String = String.Empty
        Dim o_query As SelectQuery = New SelectQuery("Win32_ComputerSystem")
        Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher(o_query)

        For Each o As ManagementObject In searcher.Get()
            ostring = o("totalphysicalmemory").ToString
        Next

        Return ostring
    End Function

#End Region

#Region "LogicalDiskInfo"

    ''' <summary>
    ''' Builds one line per logical disk in the form "Name - DeviceID - Caption - DriveType", each
    ''' line ending with Environment.NewLine, the last one included; with no disks the result is an
    ''' empty string.
    ''' </summary>
    Friend Function GetLogicalDiskInfo_HardDisks() As String
        Dim ostring As New System.Text.StringBuilder
        Dim o_query As SelectQuery = New SelectQuery("Win32_LogicalDisk")
        Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher(o_query)

        For Each moHD As ManagementObject In searcher.Get()
            ostring.Append(moHD("Name").ToString)
            ostring.Append(" - ")
            ostring.Append(moHD("DeviceID").ToString)
            ostring.Append(" - ")
            ostring.Append(moHD("Caption").ToString)
            ostring.Append(" - ")
            ostring.Append(moHD("DriveType").ToString)
            ostring.Append(Environment.NewLine)
        Next

        Return ostring.ToString
    End Function

    ''' <summary>
    ''' Pass the bare letter: the colon is added here, so "D" binds the path
    ''' win32_logicaldisk.deviceid='D:', while "D:" would produce 'D::' and match nothing.
    ''' </summary>
    Friend Function GetLogicalDiskInfo_Name(Optional strDriveLetter As String = "C") As String
        Dim o_query As New ManagementObject(String.Format("win32_logicaldisk.deviceid='{0}:'", strDriveLetter))
        ' Get loads the instance's properties from WMI before they are read; if no disk has that
        ' DeviceID, the call fails with an exception that reaches the caller.
        o_query.Get()
        Return o_query("Name").ToString
    End Function

    Friend Function GetLogicalDiskInfo_DevideID(Optional strDriveLetter As String = "C") As String
        Dim o_query As New ManagementObject(String.Format("win32_logicaldisk.deviceid='{0}:'", strDriveLetter))
        o_query.Get()
        Return o_query("DeviceID").ToString
    End Function

    Friend Function GetLogicalDiskInfo_Caption(Optional strDriveLetter As String = "C") As String
        Dim o_query As New ManagementObject(String.Format("win32_logicaldisk.deviceid='{0}:'", strDriveLetter))
        o_query.Get()
        Return o_query("Caption").ToString
    End Function

    Friend Function GetLogicalDiskInfo_DriveType(Optional strDriveLetter As String = "C") As String
        Dim o_query As New ManagementObject(String.Format("win32_logicaldisk.deviceid='{0}:'", strDriveLetter))
        o_query.Get()
        Return o_query("DriveType").ToString
    End Function

    Friend Function GetLogicalDiskInfo_SerialNumber(Optional strDriveLetter As String = "C") As String
        Dim o_query As New ManagementObject(String.Format("win32_logicaldisk.deviceid='{0}:'", strDriveLetter))
        o_query.Get()
        Return o_query("VolumeSerialNumber").ToString
    End Function

    Friend Function GetLogicalDiskInfo_FreeSpace(Optional strDriveLetter As String = "C") As String
        Dim o_query As New ManagementObject(String.Format("win32_logicaldisk.deviceid='{0}:'", strDriveLetter))
        o_query.Get()
        ' The free space is returned as the number text WMI supplies; a drive reporting no value
        ' makes ToString throw.
        Return o_query("FreeSpace").ToString
    End Function

#End Region

#Region "BaseBoardInfo"

    ''' <summary>
    ''' Reads the board serial from the last Win32_BaseBoard instance enumerated, or an empty string
    ''' if none exist.
    ''' </summary>
    Friend Function GetBaseBoardInfo_SerialNumber() As String
        Dim ostring As String = String.Empty
        Dim o_query As SelectQuery = New SelectQuery("Win32_BaseBoard")
        Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher(o_query)

        For Each o As ManagementObject In searcher.Get()
            ostring = o("SerialNumber").ToString
        Next

        Return ostring
    End Function

    Friend Function GetBaseBoardInfo_Manufacturer() As String
        Dim ostring As String = String.Empty
        Dim o_query As SelectQuery = New SelectQuery("Win32_BaseBoard")
        Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher(o_query)

        For Each o As ManagementObject In searcher.Get()
            ostring = o("Manufacturer").ToString
        Next

        Return ostring
    End Function

    Friend Function GetBaseBoardInfo_Product() As String
        Dim ostring As String = String.Empty
        Dim o_query As SelectQuery = New SelectQuery("Win32_BaseBoard")
        Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher(o_query)

        For Each o As ManagementObject In searcher.Get()
            ostring = o("Product").ToString
        Next

        Return ostring
    End Function

#End Region

#Region "HWInfo"

    ''' <summary>
    ''' On a machine with several processors, only the id of the last one enumerated is returned.
    ''' </summary>
    Friend Function GetHWInfo_ProcessorId() As String
        Dim ostring As String = String.Empty
        Dim o_query As SelectQuery = New SelectQuery("Win32_processor")
        Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher(o_query)

        For Each o As ManagementObject In searcher.Get()
            ostring = o("processorId").ToString
        Next

        Return ostring
    End Function

    ''' <summary>
    ''' Returns the drive letter of the last CD-ROM drive found, or an empty string when the machine
    ''' has none.
    ''' </summary>
    Friend Function GetHWInfo_CDROMDrive() As String
        Dim ostring As String = String.Empty
        Dim o_query As SelectQuery = New SelectQuery("Win32_CDROMDrive")
        Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher(o_query)

        For Each o As ManagementObject In searcher.Get()
            ostring = o("Drive").ToString
        Next

        Return ostring
    End Function

    ''' <summary>
    ''' Takes the MAC address of the first adapter configuration whose IPEnabled is true, with
    ''' colons removed, so six colon-separated pairs become twelve characters.
    ''' </summary>
    Friend Function GetHWInfo_MACAddress() As String
        Dim ostring As String = String.Empty
        Dim mc As New ManagementClass("Win32_NetworkAdapterConfiguration")
        Dim HwInfo = mc.GetInstances
        For Each mo As ManagementObject In HwInfo
            ' Once a MAC has been stored, later adapters are skipped by this check, which keeps
            ' the first IP-enabled match.
            If ostring.Equals(String.Empty) Then
                If CBool(mo("IPEnabled")) Then ostring = mo("MacAddress").ToString
                mo.Dispose()
            End If
            ' Runs on every pass, but after the first removal the string holds no colons, so later
            ' passes leave it unchanged.
            ostring = ostring.Replace(":", String.Empty)
        Next
        Return ostring
    End Function

#End Region

#Region ".NetVersion"

    ''' <summary>
    ''' Prefers the label derived from the Release value and falls back to the registry scan only
    ''' when that label is empty, for example when the v4 Full key or its Release value is missing.
    ''' </summary>
    Friend Function GetDotNetVersionFromRegistry() As String

        Dim v As String = String.Empty

        v = GetDotNetVersion_45Plus()
        If v.Length < 1 Then v = GetDotNetVersion_Any() ' <-- Fallback this will work but some numbers can be up to 4.8.x

        Return v
    End Function

    Private Function GetDotNetVersion_45Plus() As String
        Dim v As String = String.Empty
        ' RegistryView.Default follows the bitness of the running process, so a 32-bit process on
        ' a 64-bit system reads the 32-bit view of HKLM.
        Dim regKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Default).OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full\")
        If (regKey IsNot Nothing) AndAlso (regKey.GetValue("Release") IsNot Nothing) Then
            Dim releaseKey As Integer = CInt(regKey.GetValue("Release"))
            ' Thresholds are tested from highest to lowest and the first match wins; for example,
            ' Release 461900 fails the 533320 and 528040 tests and passes 461808, giving "4.7.2".
            ' A value below 378389 leaves v empty, which triggers the fallback.
            If releaseKey >= 533320 Then ' Win 11
                v = "4.8.1 or later"
            ElseIf releaseKey >= 528040 Then
                v = "4.8"
            ElseIf releaseKey >= 461808 Then
                v = "4.7.2"
            ElseIf releaseKey >= 461308 Then
                v = "4.7.1"
            ElseIf releaseKey >= 460798 Then
                v = "4.7"
            ElseIf releaseKey >= 394802 Then
                v = "4.6.2"
            ElseIf releaseKey >= 394254 Then
                v = "4.6.1"
            ElseIf releaseKey >= 393295 Then
                v = "4.6"
            ElseIf releaseKey >= 379893 Then
                v = "4.5.2"
            ElseIf releaseKey >= 378675 Then
                v = "4.5.1"
            ElseIf releaseKey >= 378389 Then
                v = "4.5"
            End If
        End If
        ' The key is closed here whether or not a label was found; when OpenSubKey returned
        ' Nothing there is nothing to release.
        If regKey IsNot Nothing Then
            regKey.Close()
            regKey.Dispose()
            regKey = Nothing
        End If
        Return v
    End Function

    Private Function GetDotNetVersion_Any() As String
        Dim v As String = String.Empty
        ' Looks one level under NDP for subkeys whose names start with "v", then reads their
        ' Version value or, if that is absent, the Version values of their child keys.
        Dim regKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Default).OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\")
        If regKey IsNot Nothing Then
            Dim tempVersion As String = String.Empty
            Dim tempKey As RegistryKey = Nothing
            Dim max1 As Integer = 0
            Dim max2 As Integer = 0
            Dim max3 As Integer = 0
            For Each versionKeyName As String In regKey.GetSubKeyNames() ' look at resulting subfolders v1, v2, v3
                If versionKeyName.StartsWith("v") Then ' v1.2.3 <-- extract "1.2.3"
                    tempKey = regKey.OpenSubKey(versionKeyName)
                    ' Missing Version values default to an empty string, and
                    ' UpdateDotNetVersionFromString ignores those.
                    tempVersion = DirectCast(tempKey.GetValue("Version", String.Empty), String)
                    If tempVersion.Length < 1 Then
                        ' Keys without their own Version keep it in child keys, and each child's
                        ' value is offered to the running maximum in turn.
                        For Each subKey As String In tempKey.GetSubKeyNames() ' look at resulting subfolders v1, v2, v3
                            Using childKey As RegistryKey = tempKey.OpenSubKey(subKey)
                                tempVersion = DirectCast(childKey.GetValue("Version", String.Empty), String)
                            End Using
                            UpdateDotNetVersionFromString(tempVersion, max1, max2, max3)
                        Next
                    Else
                        UpdateDotNetVersionFromString(tempVersion, max1, max2, max3)
                    End If
                    ' tempKey is reopened for each matching subkey, so it is closed inside the
                    ' loop rather than once at the end.
                    tempKey.Close()
                End If
            Next
            regKey.Close()
            regKey.Dispose()
            regKey = Nothing
            tempKey = Nothing
            ' max1 stays 0 when no usable Version string was found, and the function then returns
            ' an empty string instead of "0.0.0".
            If max1 > 0 Then
                v = String.Format("{0}.{1}.{2}", max1, max2, max3)
            End If
        End If
        Return v
    End Function

    ''' <summary>
    ''' Keeps v1.v2.v3 as the highest version seen so far, comparing the major, then the minor, then
    ''' the third part. Strings with fewer than three dot-separated parts are ignored, and parts
    ''' after the third are dropped.
    ''' </summary>
    Private Sub UpdateDotNetVersionFromString(version_name As String,
                                              ByRef v1 As Integer, ByRef v2 As Integer, ByRef v3 As Integer)
        If version_name.Length > 0 Then
            If version_name.Contains(".") Then
                Dim params() As String = version_name.Split("."c)
                ' For example, with 4.7.3 held and the input "4.8.04084", the majors tie, 8 beats
                ' 7, and the result becomes 4.8.4084, since Integer.Parse drops the leading zero.
                If params.Length > 2 Then
                    ' A non-numeric part makes Integer.Parse throw, and the exception propagates
                    ' out through GetDotNetVersion_Any to the caller.
                    Dim cv1 As Integer = Integer.Parse(params(0))
                    Dim cv2 As Integer = Integer.Parse(params(1))
                    Dim cv3 As Integer = Integer.Parse(params(2))
                    ' A higher major replaces all three parts at once, so the minor and third
                    ' parts always belong to the same version as the major.
                    If cv1 > v1 Then
                        v1 = cv1
                        v2 = cv2
                        v3 = cv3
                    ElseIf cv1 = v1 Then
                        If cv2 > v2 Then
                            v2 = cv2
                            v3 = cv3
                        ElseIf cv2 = v2 Then
                            If cv3 > v3 Then
                                v3 = cv3
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

#End Region

End Module
