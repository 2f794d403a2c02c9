Imports System.Globalization
Imports System.IO
Imports System.Text
' The settings resource "0" is plain text: one "Name=value" line for each field, in the order
' AppSettings.LoadSettings reads them. The name only documents the line; the value follows the first "=".
Module ResourceStream
    Public Function Unpack(stream As Stream) As TextReader
        Return New StreamReader(stream, Encoding.UTF8)
    End Function
End Module
Class ResourceReader
    Private ReadOnly lines As TextReader
    Public Sub New(lines As TextReader)
        Me.lines = lines
    End Sub
    Public Function ReadString() As String
        Dim line As String = lines.ReadLine()
        Return Mid(line, InStr(line, "=") + 1)
    End Function
    Public Function ReadInt32() As Integer
        Return Integer.Parse(ReadString(), CultureInfo.InvariantCulture)
    End Function
    Public Function ReadDouble() As Double
        Return Double.Parse(ReadString(), CultureInfo.InvariantCulture)
    End Function
    Public Function ReadSByte() As SByte
        Return SByte.Parse(ReadString(), CultureInfo.InvariantCulture)
    End Function
    Public Function ReadSingle() As Single
        Return Single.Parse(ReadString(), CultureInfo.InvariantCulture)
    End Function
End Class
