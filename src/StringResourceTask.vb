' Build step: writes the text file as a .res file holding one Win32 resource, RT_RCDATA (10)
' with the ID 101, the layout that the page's ReadStringResource reads.
Public Class StringResourceTask
    Inherits Microsoft.Build.Utilities.Task

    Public Property TextFile As String
    Public Property ResFile As String

    Public Overrides Function Execute() As Boolean
        Dim data As Byte() = System.IO.File.ReadAllBytes(TextFile)
        Using writer As New System.IO.BinaryWriter(System.IO.File.Create(ResFile))
            ' The usual empty first entry, then the text's entry.
            For Each entry As Integer() In {New Integer() {0, 0, 0, 0}, New Integer() {data.Length, 10, 101, &H30}}
                writer.Write(entry(0)) ' DataSize
                writer.Write(32) ' HeaderSize
                writer.Write(&HFFFFUS) : writer.Write(CUShort(entry(1))) ' Type
                writer.Write(&HFFFFUS) : writer.Write(CUShort(entry(2))) ' Name
                writer.Write(0) ' DataVersion
                writer.Write(CUShort(entry(3))) ' MemoryFlags
                writer.Write(0US) ' LanguageId
                writer.Write(0) ' Version
                writer.Write(0) ' Characteristics
            Next
            writer.Write(data)
            writer.Write(New Byte((4 - data.Length Mod 4) Mod 4 - 1) {})
        End Using
        Return True
    End Function

End Class
