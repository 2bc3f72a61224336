Imports Microsoft.Win32

<System.Runtime.InteropServices.ComVisible(False)> Module mdlReg
    Private fileEncoding As System.Text.Encoding = New System.Text.UTF8Encoding
    Const AppROOT = "SOFTWARE\\DrasaTec\\ArgosTools"
    Const MANUFACTURER_NAME As String = "DrasaTec"
    Const KEY_NAME As String = "AT_InstallDate"
    Const PURCHASE_NUMBER As Integer = 1
    Const PRODUCT_NAME As String = "AT"
    Const DAYSLIMIT = 7

    Public Enum enumVersionType
        'Version without limitations
        vtFull = 0
        vtExclusive
        vtLimited
    End Enum

    'Check the mutual compliance of regname and Key register values setting the version allowed (or limited) 
    Function CheckKey(ByVal regName As String, ByVal regKey As String) As enumVersionType
        Dim i As Short
        Dim regCode As String

        'Array of respective codes
        Dim regCodeList(2) As String
        'Full version
        regCodeList(enumVersionType.vtFull) = "F"
        regCodeList(enumVersionType.vtExclusive) = "E"
        For i = 0 To regCodeList.Length - 1
            'Encoding the key record with regCodeList(i)
            Dim RawDataBuffer As Byte()
            'MD5 hash
            RawDataBuffer = fileEncoding.GetBytes(PRODUCT_NAME & enumVersionType.vtExclusive & regCodeList(i) & regName)
            Dim dorse As New System.Security.Cryptography.MD5CryptoServiceProvider
            Dim EncryptedByteArray As Byte() = dorse.ComputeHash(RawDataBuffer)
            Dim b64 As String
            'Conversion to text
            b64 = Convert.ToBase64String(EncryptedByteArray)
            'Comparing with the key
            If (regKey = b64.Substring(0, 10)) Then
                'Valid key detected
                CheckKey = i
                Exit Function
            End If
        Next
        'Limited version
        CheckKey = enumVersionType.vtLimited
    End Function
    'Getting the HashString
    Function HashString(ByVal sString As String) As String
        Dim dorse As New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim RawDataBuffer As Byte() = fileEncoding.GetBytes(sString)
        Dim EncryptedByteArray As Byte() = dorse.ComputeHash(RawDataBuffer)
        Dim b64 As String
        b64 = Convert.ToBase64String(EncryptedByteArray)
        HashString = Left(b64, b64.Length - 2)
    End Function


    'Setting the installation date for the evaluation period
    Sub SetInstallDate()

        'Writing in registry machine information
        Dim sMANUFACTURER_NAME As String = HashString(MANUFACTURER_NAME)
        Dim sPRODUCT_NAME As String = HashString(PRODUCT_NAME & PURCHASE_NUMBER)
        Dim sKEY_NAME As String = HashString(KEY_NAME)

        Dim subKEY As String = "SOFTWARE\\Classes\\" & sMANUFACTURER_NAME & "\\" & sPRODUCT_NAME
        Dim pREgKey As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(subKEY, True)

        If pREgKey Is Nothing Then
            pREgKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(subKEY)
        End If
        If pREgKey.GetValue(sKEY_NAME, 0) = 0 Then
            'Calculates the days elapsed from 1/1/2000
            Dim d As Date
            d = d.AddYears(1999)
            Dim ts As TimeSpan = Now.Subtract(d)
            Dim value As Integer = ts.TotalDays
            pREgKey.SetValue(sKEY_NAME, value)
        End If

    End Sub

    'Checking if the grace period is elapsed

    Function DateIsExpired() As Boolean

        'Reading machine info
        Dim sMANUFACTURER_NAME As String = HashString(MANUFACTURER_NAME)
        Dim sPRODUCT_NAME As String = HashString(PRODUCT_NAME & PURCHASE_NUMBER)
        Dim sKEY_NAME As String = HashString(KEY_NAME)


        'RegKey
        Dim subKEY As String = "SOFTWARE\\Classes\\" & sMANUFACTURER_NAME & "\\" & sPRODUCT_NAME
        Dim pREgKey As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(subKEY, True)

        If pREgKey Is Nothing Then
            'Install date not set
            DateIsExpired = True
        Else
            'Calculates the current day elapsed from 1/1/2000
            Dim d As Date
            d = d.AddYears(1999)
            Dim ts As TimeSpan = Now.Subtract(d)
            Dim CurrentDay As Integer = ts.TotalDays

            'Calculate the days in demo version 
            If CurrentDay - pREgKey.GetValue(sKEY_NAME, 0) > DAYSLIMIT Then
                DateIsExpired = True
            Else
                DateIsExpired = False
            End If
        End If
    End Function

    Function DaysLeft() As Integer

        'Reading machine info
        Dim sMANUFACTURER_NAME As String = HashString(MANUFACTURER_NAME)
        Dim sPRODUCT_NAME As String = HashString(PRODUCT_NAME & PURCHASE_NUMBER)
        Dim sKEY_NAME As String = HashString(KEY_NAME)

        Dim subKEY As String = "SOFTWARE\\Classes\\" & sMANUFACTURER_NAME & "\\" & sPRODUCT_NAME
        Dim pREgKey As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(subKEY, True)

        If pREgKey Is Nothing Then
            'Install date not set
            Return (-1)
        Else
            'Calculates the current day elapsed from 1/1/2000
            Dim d As Date
            d = d.AddYears(1999)
            Dim ts As TimeSpan = Now.Subtract(d)
            Dim CurrentDay As Integer = ts.TotalDays
            Return (DAYSLIMIT - (CurrentDay - pREgKey.GetValue(sKEY_NAME, 0)))
        End If
    End Function

    'Check and get the Registration status
    Function IsDemo() As Boolean

        Try

            'RegKey searched in the local machine of whole user 
            Dim pREgKey As RegistryKey

            pREgKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(AppROOT, True)
            Dim stName As String = pREgKey.GetValue("RegName", "")
            Dim stKey As String = pREgKey.GetValue("RegKey", "")


            If CheckKey(stName, stKey) <> enumVersionType.vtLimited Then
                IsDemo = False
            Else
                'Demo version
                Return True
            End If
        Catch
            Return True
        End Try
    End Function

End Module
