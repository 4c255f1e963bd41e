Imports Microsoft.Win32
Imports Microsoft.Win32.Registry


''' <summary>
''' Reads and writes single registry values under a root key chosen by RegistryHive. RegValue
''' reports problems through the ByRef ErrInfo text and returns an empty string on failure.
''' WriteToRegistry creates the subkey if it is missing and reduces every outcome to True or False.
''' </summary>
Public Class RegistryFunctions

    Public Shared Function RegValue(ByVal Hive As RegistryHive, ByVal Key As String, _
        ByVal ValueName As String, ByRef ErrInfo As String) As String
        Dim TheKey As Microsoft.Win32.RegistryKey = Nothing
        Dim RKey As Microsoft.Win32.RegistryKey
        Dim Retval As String = ""

        ' A hive value not listed here leaves TheKey as Nothing, so OpenSubKey below throws and
        ' the catch records the message in ErrInfo.
        Select Case Hive
            Case RegistryHive.ClassesRoot
                TheKey = ClassesRoot
            Case RegistryHive.CurrentConfig
                TheKey = CurrentConfig
            Case RegistryHive.CurrentUser
                TheKey = CurrentUser
            Case RegistryHive.DynData
                TheKey = DynData
            Case RegistryHive.LocalMachine
                TheKey = LocalMachine
            Case RegistryHive.PerformanceData
                TheKey = PerformanceData
            Case RegistryHive.Users
                TheKey = Users
        End Select

        Try
            RKey = TheKey.OpenSubKey(Key)
            ' A missing subkey is not treated as an exception. Retval stays empty and the Finally
            ' block supplies the "no value" message instead.
            If RKey IsNot Nothing Then
                Retval = CStr(RKey.GetValue(ValueName))
                RKey.Close()
            End If
        Catch ex As Exception
            ErrInfo = ex.Message
        Finally
            ' ErrInfo is not cleared on entry, so a non-empty value passed in by the caller stops
            ' this message from being set. A value that exists but is an empty string also gets
            ' this message.
            If ErrInfo = "" And Retval = "" Then ErrInfo = "No value found for requested registry key"
        End Try

        Return Retval
    End Function

    Public Shared Function WriteToRegistry(ByVal ParentKeyHive As RegistryHive, _
        ByVal SubKeyName As String, ByVal ValueName As String, _
        ByVal Value As Object) As Boolean
        Dim TheKey As Microsoft.Win32.RegistryKey
        Dim MySubKey As Microsoft.Win32.RegistryKey

        TheKey = Nothing

        Try
            Select Case ParentKeyHive
                Case RegistryHive.ClassesRoot
                    TheKey = Microsoft.Win32.Registry.ClassesRoot
                Case RegistryHive.CurrentConfig
                    TheKey = Microsoft.Win32.Registry.CurrentConfig
                Case RegistryHive.CurrentUser
                    TheKey = Microsoft.Win32.Registry.CurrentUser
                Case RegistryHive.DynData
                    TheKey = Microsoft.Win32.Registry.DynData
                Case RegistryHive.LocalMachine
                    TheKey = Microsoft.Win32.Registry.LocalMachine
                Case RegistryHive.PerformanceData
                    TheKey = Microsoft.Win32.Registry.PerformanceData
                Case RegistryHive.Users
                    TheKey = Microsoft.Win32.Registry.Users
            End Select
            ' The key is opened writable because SetValue needs write access. CreateSubKey returns
            ' a writable key when the subkey is absent.
            MySubKey = TheKey.OpenSubKey(SubKeyName, True)
            If MySubKey Is Nothing Then
                MySubKey = TheKey.CreateSubKey(SubKeyName)
            End If

            MySubKey.SetValue(ValueName, Value)
            MySubKey.Close()
            Return True

        Catch ex As Exception
            ' Every failure, such as an unlisted hive or denied access, gives only False, and the
            ' exception details are discarded.
            Return False

        End Try

    End Function

End Class
