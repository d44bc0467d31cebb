' Provides thin helpers over Microsoft.Win32.Registry that take the hive as "HKCU", "HKLM" or
' "HKCR", case-insensitively through UCase. An unrecognised hive leaves theKey Nothing, so the
' call does nothing or returns 1. The read and write helpers return 0 on success and 1 on failure
' instead of throwing. Every helper closes the key it opened.
Option Strict On
Option Explicit On

Imports Microsoft.Win32

Module modRegistry

    ''' <summary>
    ''' Opens the key as writable and deletes the whole tree under subkey. Errors, such as a missing
    ''' subkey, are swallowed.
    ''' </summary>
    Public Sub fDeleteKeyValues(ByVal topKey As String, ByVal key As String, ByVal subkey As String)
        Dim theKey As RegistryKey

        topKey = UCase(topKey)
        Select Case topKey
            Case "HKCU"
                theKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(key, True)
            Case "HKLM"
                theKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(key, True)
            Case "HKCR"
                theKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(key, True)
        End Select

        Try
            If Not theKey Is Nothing Then
                theKey.DeleteSubKeyTree(subkey)
            End If
        Catch ex As Exception
        End Try
        If Not theKey Is Nothing Then
            theKey.Close()
        End If
    End Sub

    ''' <summary>
    ''' Value names are scanned case-insensitively before GetValue, so a missing value yields
    ''' defaultValue and 1. For example, a stored "menus" still matches "Menus". If an exception
    ''' occurs, it returns 1 and leaves returnValue as the caller passed it.
    ''' </summary>
    Public Function fReadValue(ByVal topKey As String, ByVal key As String, ByVal keyValue As String, ByVal defaultValue As Object, ByRef returnValue As Object) As Integer
        Dim theKey As RegistryKey
        topKey = UCase(topKey)
        Select Case topKey
            Case "HKCU"
                theKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(key)
            Case "HKLM"
                theKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(key)
            Case "HKCR"
                theKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(key)
        End Select

        Try
            If Not theKey Is Nothing Then
                Dim theValues As String() = theKey.GetValueNames()
                Dim exists As Boolean = False
                For i As Integer = 0 To theValues.GetUpperBound(0)
                    If theValues(i).ToUpper = keyValue.ToUpper Then
                        exists = True
                    End If
                Next
                If exists = True Then
                    returnValue = theKey.GetValue(keyValue, defaultValue)
                    ' Success sets the function result to 0 rather than returning at once, so the
                    ' Finally block still closes the key.
                    fReadValue = 0
                Else
                    returnValue = defaultValue
                    Return 1
                End If
            Else
                returnValue = defaultValue
                Return 1
            End If
        Catch
            Return 1
        Finally
            fCloseKey(theKey)
        End Try

    End Function

    ''' <summary>
    ''' A missing key is created, its handle closed, and the key reopened writable before SetValue.
    ''' SetValue picks the registry type from the object's runtime type.
    ''' </summary>
    Public Function fWriteValue(ByVal topKey As String, ByVal key As String, ByVal keyValue As String, ByRef newValue As Object) As Integer
        Dim theKey As RegistryKey

        topKey = UCase(topKey)
        Select Case topKey
            Case "HKCU"
                theKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(key, True)
                If theKey Is Nothing Then
                    ' The key doesn't exist; create it!
                    fCloseKey(Microsoft.Win32.Registry.CurrentUser.CreateSubKey(key))
                    theKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(key, True)
                End If
            Case "HKLM"
                theKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(key, True)
                If theKey Is Nothing Then
                    ' The key doesn't exist; create it!
                    fCloseKey(Microsoft.Win32.Registry.LocalMachine.CreateSubKey(key))
                    theKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(key, True)
                End If
            Case "HKCR"
                theKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(key, True)
                If theKey Is Nothing Then
                    fCloseKey(Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(key))
                    theKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(key, True)
                End If
        End Select

        Try
            If Not theKey Is Nothing Then
                theKey.SetValue(keyValue, newValue)
                fWriteValue = 0
            Else
                Return 1
            End If
        Catch
            Return 1
        Finally
            fCloseKey(theKey)
        End Try

    End Function

    ''' <summary>
    ''' Deletes a single value. Failures, such as a missing value, are ignored silently.
    ''' </summary>
    Public Sub fDeleteValue(ByVal topKey As String, ByVal key As String, ByVal keyValue As String)
        Dim theKey As RegistryKey

        topKey = UCase(topKey)
        Select Case topKey
            Case "HKCU"
                theKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(key, True)
            Case "HKLM"
                theKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(key, True)
            Case "HKCR"
                theKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(key, True)
        End Select

        Try
            If Not theKey Is Nothing Then
                theKey.DeleteValue(keyValue)
            End If
        Catch
        Finally
            fCloseKey(theKey)
        End Try

    End Sub

    ''' <summary>
    ''' Accepts Nothing, so callers can close whatever OpenSubKey returned without checking it
    ''' first.
    ''' </summary>
    Private Sub fCloseKey(ByVal theKey As RegistryKey)
        If Not theKey Is Nothing Then
            theKey.Close()
        End If
    End Sub

End Module
