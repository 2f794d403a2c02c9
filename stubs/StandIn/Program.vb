' Stand-in for the main program, its updater, the component, the component installer and the launcher,
' laid beside ERRCheck.exe under each name the settings give. It carries a version, notes the name it
' was started under and its arguments as a line of StandIn.log beside it, and exits.
Imports System.IO
Module Program
    Sub Main(args As String())
        Dim exe As String = System.Reflection.Assembly.GetEntryAssembly().Location
        File.AppendAllText(Path.Combine(Path.GetDirectoryName(exe), "StandIn.log"), Path.GetFileName(exe) & " " & String.Join(" ", args) & Environment.NewLine)
    End Sub
End Module
