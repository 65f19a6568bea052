' Holds shared paths for the settings, log and XML files, all Nothing until assigned.
Imports System
Imports System.Windows.Forms

Namespace CydaLor
Public Class Settings
    Public Shared INI_File As String = Nothing
    Public Shared Log_File As String = Nothing
    Public Shared Xml_File As String = Nothing
End Class
End Namespace
