''' <summary>
''' Module-level shared items: a help context constant, an Object slot named gobjGeoApp, a structure
''' of four Integer window edges, and Win32 imports for GetWindowRect and WinHelpA. Main_Renamed has
''' an empty body.
''' </summary>
Module modCarrers

    Public Const HELP_CONTEXT As Short = 1
    Public gobjGeoApp As Object        'GeoMedia's app object

    Public Structure RectType
        Dim iLeft As Integer
        Dim iTop As Integer
        Dim iright As Integer
        Dim ibottom As Integer
    End Structure

    ' Win32 API declarations.

    Declare Function GetWindowRect Lib "user32" ( _
        ByVal hwnd As Integer, _
        ByRef lpRect As RectType) As Integer

    Declare Function WinHelp Lib "user32" Alias "WinHelpA" ( _
        ByVal hwnd As Integer, _
        ByVal lpHelpFile As String, _
        ByVal wCommand As Integer, _
        ByVal dwData As Integer) As Integer


    Public Sub Main_Renamed()

    End Sub

End Module
