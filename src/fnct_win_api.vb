Module fnct_win_api

    ''' <summary>
    ''' This is the ANSI entry point, so the strings are marshalled as ANSI and window handles are
    ''' passed as 32-bit Integers.
    ''' </summary>
    Public Declare Function ShellExecute Lib "shell32.dll" _
    Alias "ShellExecuteA" (ByVal hwnd As Integer, _
     ByVal OPERATION As String, ByVal FILENAME As String, _
     ByVal PARAMETERS As String, ByVal PATH As String, _
     ByVal SHOWCMD As Integer) As Integer

    ''' <summary>
    ''' Takes the same Integer handle form.
    ''' </summary>
    Public Declare Function ShowWindow Lib "user32.dll" (ByVal hwnd As Integer, ByVal ncmdshow As Integer) As Boolean

End Module
