''' <summary>
''' Compiled in off Windows only: Mono's Shell starts no batch file, so a .bat goes to the command
''' processor as it does on Windows, and anything else straight on to Interaction.Shell.
''' </summary>
Module MonoShell
    Function Shell(PathName As String, Optional Style As AppWinStyle = AppWinStyle.MinimizedFocus, Optional Wait As Boolean = False, Optional Timeout As Integer = -1) As Integer
        If PathName.EndsWith(".bat", StringComparison.OrdinalIgnoreCase) Then PathName = "cmd /c " & PathName
        Return Microsoft.VisualBasic.Interaction.Shell(PathName, Style, Wait, Timeout)
    End Function
End Module
