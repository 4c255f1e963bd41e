' Shared helpers that read and write a single named value under a key in one of the RegistryHive
' base keys. Each helper first maps the enum to the matching Registry root. Reading never throws:
' it returns an empty string and reports the problem through ErrInfo. Writing creates the key if
' needed and returns only success or failure.
Option Explicit On

Imports Microsoft.Win32

Public Class RegistryFunctions

    Public Shared Function RegValue(ByVal Hive As RegistryHive, ByVal Key As String, ByVal ValueName As String, ByRef ErrInfo As String) As String

        Dim HiveKey As RegistryKey = Nothing
        Dim ParentKey As RegistryKey
        Dim RetVal As String = ""

        Select Case Hive
            Case RegistryHive.ClassesRoot : HiveKey = Registry.ClassesRoot
            Case RegistryHive.CurrentConfig : HiveKey = Registry.CurrentConfig
            Case RegistryHive.CurrentUser : HiveKey = Registry.CurrentUser
            Case RegistryHive.DynData : HiveKey = Registry.DynData
            Case RegistryHive.LocalMachine : HiveKey = Registry.LocalMachine
            Case RegistryHive.PerformanceData : HiveKey = Registry.PerformanceData
            Case RegistryHive.Users : HiveKey = Registry.Users
        End Select

        Try
            ' Opens the key read-only; a missing key gives Nothing, so RetVal stays empty.
            ParentKey = HiveKey.OpenSubKey(Key)
            If Not ParentKey Is Nothing Then
                ' A missing value gives Nothing, which CStr turns into an empty result; a value
                ' type CStr cannot convert throws and ends up in ErrInfo.
                RetVal = CStr(ParentKey.GetValue(ValueName))
                ParentKey.Close()
            End If
        Catch ex As Exception
            ErrInfo = ex.Message
        Finally
            ' This runs after success or failure alike, so an empty value and a missing one
            ' produce the same message. A non-empty ErrInfo passed in by the caller is left as it
            ' is.
            If ErrInfo = "" And RetVal = "" Then ErrInfo = "No value found for requested registry key"
        End Try

        Return RetVal

    End Function

    Public Shared Function WriteToRegistry(ByVal ParentKeyHive As Microsoft.Win32.RegistryHive, ByVal SubKeyName As String, ByVal ValueName As String, ByVal Value As Object) As Boolean
        Dim PKey As Microsoft.Win32.RegistryKey
        Dim SubKey As Microsoft.Win32.RegistryKey

        PKey = Nothing

        Try
            Select Case ParentKeyHive
                Case RegistryHive.ClassesRoot : PKey = Registry.ClassesRoot
                Case RegistryHive.CurrentConfig : PKey = Registry.CurrentConfig
                Case RegistryHive.CurrentUser : PKey = Registry.CurrentUser
                Case RegistryHive.DynData : PKey = Registry.DynData
                Case RegistryHive.LocalMachine : PKey = Registry.LocalMachine
                Case RegistryHive.PerformanceData : PKey = Registry.PerformanceData
                Case RegistryHive.Users : PKey = Registry.Users
            End Select

            ' Opening with True requests write access. If the key does not exist, CreateSubKey
            ' makes it along with any missing parent keys.
            SubKey = PKey.OpenSubKey(SubKeyName, True)

            If SubKey Is Nothing Then
                SubKey = PKey.CreateSubKey(SubKeyName)
            End If

            ' SetValue picks the registry value kind from the runtime type of Value.
            SubKey.SetValue(ValueName, Value)
            SubKey.Close()

            Return True

        Catch ex As Exception
            ' Any failure, such as denied access, is reduced to False and the exception is
            ' discarded.
            Return False
        End Try

    End Function

End Class
