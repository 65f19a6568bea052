Namespace PinballX
Partial Public Class Plugin
    ''' <summary>
    ''' Layout of the table details the front end passes by pointer. Marshal.PtrToStructure fills
    ''' the fields in declaration order, so the order and types here must match what the front end
    ''' writes.
    ''' </summary>
    Public Structure PlugInInfo_1
        Public System As String                      ' Name of the System
        Public SystemName As String                  ' Nick name of the system
        Public INI As String                         ' Name of system INI file
        Public GameName As String                    ' Name of game/table file
        Public GameDescription As String             ' Full table description
        Public GameShortDescription As String        ' Short table description
        Public TableFile As String                   ' The actual file to be run
        Public TablePath As String                   ' Full path to the table file
        Public Parameters As String                  ' Table parameters to pass to the system
        ''' <summary>
        ''' Numeric and Boolean fields reach command lines as their text, e.g. a DisplayWidth of
        ''' 1920 becomes "1920".
        ''' </summary>
        Public DisplayWidth As Integer
        Public DisplayHeight As Integer
        Public DisplayRotation As Integer
        Public DisplayWindowed As Boolean
        Public PlayFieldDisplayNbr As Integer
        Public BackGlassDisplayNbr As Integer
        Public DMDDisplayNbr As Integer
        Public Filter As String
        Public VideoImage_Playfield As String
        Public VideoImage_BackGlass As String
        Public VideoImage_DMD As String
        Public VideoImage_Wheel As String
        Public LastPlayed As String
        Public TimesPlayed As Int64
        Public SecondsPlayed As Int64
        Public HighScore_1 As String
        Public HighScore_2 As String
        Public HighScore_3 As String
    End Structure
End Class
End Namespace
