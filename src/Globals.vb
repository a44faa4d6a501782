' Fills the shared ModuleDictionary with node-ID-to-name pairs from the Modules section of an ini
' file. That file has the executable's path with its extension changed to .ini.
Imports System.IO
Imports System.Reflection

Module Globals

    Public ModuleDictionary As New Dictionary(Of UInt16, String)

    Public Sub LoadINIFile()
        Dim sINIFile As String = Path.ChangeExtension(Assembly.GetExecutingAssembly.Location, ".ini")
        Dim sKeys(-1) As String

        Try
            IniFile.SectionKeys("Modules", sINIFile, sKeys)
            For Each k In sKeys
                Try
                    ' Keys are read as hex, so 1A becomes node 26. The empty Catch skips a key
                    ' that fails to parse or repeats an ID already added.
                    Dim iNodeID As UInt16 = UInt16.Parse(k, Globalization.NumberStyles.HexNumber)
                    Dim sNodeName As String = IniFile.ReadINIFile("Modules", k, "", sINIFile)
                    ModuleDictionary.Add(iNodeID, sNodeName)
                Catch ex As Exception
                End Try
            Next

        Catch ex As Exception
        End Try
    End Sub

End Module
