''' <summary>
''' Reads and writes registry values under a root chosen by RootKey, giving back True/False or a
''' default instead of throwing. A failed write under HKEY_LOCAL_MACHINE falls back to
''' HKEY_CURRENT_USER. Once ForceCurrentUser is set, every later SetValue on this instance writes to
''' HKEY_CURRENT_USER whatever root is passed. Reads have no fallback: GetValueString looks only in
''' the root asked for, and GetValueInt builds on it.
''' </summary>
Public Class CRegistry
    ''' <summary>
    ''' Starts False and is set only by SetValue's HKEY_LOCAL_MACHINE fallback, or by a caller,
    ''' since it is public.
    ''' </summary>
    Public ForceCurrentUser As Boolean
    Enum RootKey As Integer
        HKEY_CURRENT_USER = 0
        HKEY_LOCAL_MACHINE = 1
        HKEY_CLASSES_ROOT = 2
        HKEY_USERS = 3
        HKEY_CURRENT_CONFIG = 4
    End Enum

    Public Sub New()
        ForceCurrentUser = False
    End Sub

    Public Function CreateKey(ByVal Key As RootKey, ByVal SubKey As String) As Boolean
        Try

            ' CreateSubKey opens a key that already exists, so calling this again for the same key
            ' still returns True.
            Select Case Key
                Case RootKey.HKEY_CURRENT_USER
                    Registry.CurrentUser.CreateSubKey(SubKey)
                Case RootKey.HKEY_LOCAL_MACHINE
                    Registry.LocalMachine.CreateSubKey(SubKey)
                Case RootKey.HKEY_USERS
                    Registry.Users.CreateSubKey(SubKey)
                Case RootKey.HKEY_CURRENT_CONFIG
                    Registry.CurrentConfig.CreateSubKey(SubKey)
                Case RootKey.HKEY_CLASSES_ROOT
                    Registry.ClassesRoot.CreateSubKey(SubKey)
            End Select
            Return True
        Catch ex As Exception
            ' If HKLM can't be written, the key is created under HKCU and True is still returned.
            If Key = RootKey.HKEY_LOCAL_MACHINE Then
                Try
                    Registry.CurrentUser.CreateSubKey(SubKey)
                    Return True
                Catch ex2 As Exception
                End Try
            End If
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Opens the key for writing, falls back or creates it as below, then writes Value under Item.
    ''' </summary>
    Public Function SetValue(ByVal Key As RootKey, ByVal SubKey As String, ByVal Item As String, ByVal Value As Object, ByVal CreateIfNotExist As Boolean) As Boolean
        Dim k As RegistryKey = Nothing
        Try
            ' Once set, this sends every later write to HKCU, whatever Key is passed.
            If ForceCurrentUser Then
                k = Registry.CurrentUser.OpenSubKey(SubKey, True)
            Else
                Select Case Key
                    Case RootKey.HKEY_CURRENT_USER
                        k = Registry.CurrentUser.OpenSubKey(SubKey, True)
                    Case RootKey.HKEY_LOCAL_MACHINE
                        k = Registry.LocalMachine.OpenSubKey(SubKey, True)
                    Case RootKey.HKEY_USERS
                        k = Registry.Users.OpenSubKey(SubKey, True)
                    Case RootKey.HKEY_CURRENT_CONFIG
                        k = Registry.CurrentConfig.OpenSubKey(SubKey, True)
                    Case RootKey.HKEY_CLASSES_ROOT
                        k = Registry.ClassesRoot.OpenSubKey(SubKey, True)
                End Select
            End If
        Catch exnokey As Exception
            ' The root stays HKEY_LOCAL_MACHINE here, so the retry under HKEY_CURRENT_USER is the
            ' only way the write can still happen.
            If Key = RootKey.HKEY_LOCAL_MACHINE Then
                Try
                    ' Only subkeys containing "ralverix" make the HKCU fallback permanent. Others
                    ' retry HKCU just this once.
                    If InStr(LCase(SubKey), "ralverix") > 0 Then
                        ForceCurrentUser = True
                    End If

                    ' If the key is also missing under HKEY_CURRENT_USER, k is Nothing and the
                    ' write step returns False.
                    k = Registry.CurrentUser.OpenSubKey(SubKey, True)
                Catch exnocu As Exception
                    Return False
                End Try
            Else
                ' For the other roots, the key is created only when the caller allows it, then
                ' reopened for writing; a failed create returns False at once.
                If CreateIfNotExist = True Then
                    If CreateKey(Key, SubKey) Then
                    Else
                        Return False
                    End If
                    Try
                        Select Case Key
                            Case RootKey.HKEY_CURRENT_USER
                                k = Registry.CurrentUser.OpenSubKey(SubKey, True)
                            Case RootKey.HKEY_LOCAL_MACHINE
                                k = Registry.LocalMachine.OpenSubKey(SubKey, True)
                            Case RootKey.HKEY_USERS
                                k = Registry.Users.OpenSubKey(SubKey, True)
                            Case RootKey.HKEY_CURRENT_CONFIG
                                k = Registry.CurrentConfig.OpenSubKey(SubKey, True)
                        End Select
                    Catch ex As Exception
                        Return False
                    End Try
                Else
                    Return False
                End If
            End If
        End Try

        Try
            ' A Nothing value or an unopened key writes nothing and returns False.
            If (Not k Is Nothing And Not Value Is Nothing) Then
                k.SetValue(Item, Value)
                ' The key is closed right after a successful write.
                k.Close()
                Return True
            End If
        Catch ex As Exception
            ' On a failed write the close is tried separately, so an error while closing still
            ' ends in False.
            Try
                k.Close()
            Catch excl As Exception

            End Try

            Return False
        End Try
        Return False
    End Function

    Public Function GetValueString(ByVal Key As RootKey, ByVal SubKey As String, ByVal Item As String, ByVal DefaultValue As Object) As Object
        Dim k As RegistryKey = Nothing
        Try
            Select Case Key
                Case RootKey.HKEY_CURRENT_USER
                    k = Registry.CurrentUser.OpenSubKey(SubKey, False)
                Case RootKey.HKEY_LOCAL_MACHINE
                    k = Registry.LocalMachine.OpenSubKey(SubKey, False)
                Case RootKey.HKEY_USERS
                    k = Registry.Users.OpenSubKey(SubKey, False)
                Case RootKey.HKEY_CURRENT_CONFIG
                    k = Registry.CurrentConfig.OpenSubKey(SubKey, False)
                Case RootKey.HKEY_CLASSES_ROOT
                    k = Registry.ClassesRoot.OpenSubKey(SubKey, False)
            End Select
            If Not k Is Nothing Then
                ' GetValue gives DefaultValue when Item is absent from an existing key.
                Dim Value As Object = k.GetValue(Item, DefaultValue)
                k.Close()
                Return Value
            End If
        Catch ex As Exception
        End Try
        ' Reached when the key is missing or opening it fails.
        Return DefaultValue
    End Function

    Public Function GetValueInt(ByVal Key As RootKey, ByVal SubKey As String, ByVal Item As String, ByVal DefaultValue As Integer) As Integer
        Try
            ' A stored "12" gives 12. Non-numeric text makes CInt throw, which is caught, so the
            ' default is returned.
            Return CInt(GetValueString(Key, SubKey, Item, DefaultValue))
        Catch ex As Exception
        End Try
        Return DefaultValue
    End Function

End Class
