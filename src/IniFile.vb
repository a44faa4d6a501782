' Wraps the kernel32 private-profile calls for reading and writing ini files and adds helpers on
' top of them. Each helper passes a pre-sized 4096-character string by reference and lets the API
' fill it. It then takes the result out by the returned length, or by splitting on null
' characters. ReadINIFile and WriteINIFile choose the Ansi or wide entry point by a flag, while
' the section helpers call only Ansi entry points.
Imports System.Runtime.InteropServices

Module IniFile

    ' Read value from INI file - Ansi, Char (local language)
    <DllImport("kernel32", EntryPoint:="GetPrivateProfileStringA", ExactSpelling:=True, SetLastError:=True, CharSet:=CharSet.Ansi)> _
    Public Function GetPrivateProfileString(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpSectionName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpKeyName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpDefault As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpReturnedString As String, ByVal nSize As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) As UInteger
    End Function
    ''' <summary>
    ''' This overload takes the section as an Integer so that 0 can be passed as a null pointer.
    ''' With no section named, the API fills the buffer with every section name, which INISections
    ''' relies on.
    ''' </summary>
    <DllImport("kernel32", EntryPoint:="GetPrivateProfileStringA", ExactSpelling:=True, SetLastError:=True, CharSet:=CharSet.Ansi)> _
    Public Function GetPrivateProfileString(ByVal lpSectionName As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpKeyName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpDefault As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpReturnedString As String, ByVal nSize As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) As UInteger
    End Function

    ' Read value from INI file - Unicode, wide char
    <DllImport("kernel32", EntryPoint:="GetPrivateProfileStringW", ExactSpelling:=True, SetLastError:=True, CharSet:=CharSet.Unicode)> _
    Public Function GetPrivateProfileStringW(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpSectionName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpKeyName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpDefault As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpReturnedString As String, ByVal nSize As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) As UInteger
    End Function

    ' Write value to INI file - Ansi, Char (local language)
    <DllImport("kernel32", EntryPoint:="WritePrivateProfileStringA", ExactSpelling:=True, SetLastError:=True, CharSet:=CharSet.Ansi)> _
    Public Function WritePrivateProfileString(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpApplicationName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpKeyName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpString As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) As Boolean
    End Function

    ' Write value to INI file - Unicode, wide char
    <DllImport("kernel32", EntryPoint:="WritePrivateProfileStringW", ExactSpelling:=True, SetLastError:=True, CharSet:=CharSet.Unicode)> _
    Public Function WritePrivateProfileStringW(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpApplicationName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpKeyName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpString As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) As Boolean
    End Function

    ' Read all keys and value from Ansi or Unicode INI file
    <DllImport("kernel32", EntryPoint:="GetPrivateProfileSectionA", ExactSpelling:=True, SetLastError:=True, CharSet:=CharSet.Ansi)> _
    Public Function GetPrivateProfileSection(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpAppName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpReturnedString As String, ByVal nSize As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) As UInteger
    End Function

    ' Clear all keys and value from Ansi or Unicode INI file
    <DllImport("kernel32", EntryPoint:="WritePrivateProfileSectionA", ExactSpelling:=True, SetLastError:=True, CharSet:=CharSet.Ansi)> _
    Public Function WritePrivateProfileSection(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpApplicationName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpString As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) As Boolean
    End Function

    ' Read all sections from Ansi or Unicode INI file
    <DllImport("kernel32", EntryPoint:="GetPrivateProfileSectionNamesA", ExactSpelling:=True, SetLastError:=True, CharSet:=CharSet.Ansi)> _
    Public Function GetPrivateProfileSectionNames(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpszReturnBuffer As String, ByVal nSize As Long, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) As Long
    End Function

    Public Function ReadINIFile(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String, ByVal FileName As String, Optional ByVal Unicode As Boolean = False, Optional ByVal ForceOut As Boolean = False) As String
        ' The string must be allocated up front because the API writes into it in place. The same
        ' 4096 is passed as nSize so the API stays inside that space.
        Dim sTemp As String = New String(" "c, 4096)
        Dim iResult As UInteger
        Dim sReturnString As String

        If Unicode Then
            iResult = GetPrivateProfileStringW(Section, Key, String.Empty, sTemp, 4096, FileName)
        Else
            iResult = GetPrivateProfileString(Section, Key, String.Empty, sTemp, 4096, FileName)
        End If
        ' The API returns the count of characters copied, without the terminating null, so
        ' Substring keeps just the value: a value of Engine returns 6 and yields Engine. Zero
        ' means nothing was copied, because the key is missing or blank, since the API's own
        ' default is String.Empty rather than DefaultValue.
        If iResult > 0 Then
            sReturnString = sTemp.Substring(0, CType(iResult, Integer))
        Else
            sReturnString = DefaultValue
            ' With ForceOut the default is written back, so later reads find the key in the file.
            If ForceOut Then
                WriteINIFile(Section, Key, DefaultValue, FileName, Unicode)
            End If
        End If

        Return sReturnString
    End Function

    ''' <summary>
    ''' Returns the API's Boolean result unchanged. ReadINIFile calls this to store defaults when
    ''' ForceOut is set.
    ''' </summary>
    Public Function WriteINIFile(ByVal Section As String, ByVal Key As String, ByVal Value As String, ByVal FileName As String, Optional ByVal Unicode As Boolean = False) As Boolean
        If Unicode Then
            Return WritePrivateProfileStringW(Section, Key, Value, FileName)
        Else
            Return WritePrivateProfileString(Section, Key, Value, FileName)
        End If
    End Function

    Public Function ClearSection(ByVal Section As String, ByVal FileName As String) As Boolean
        ' Writes String.Empty as the whole body of the section, so its existing entries are
        ' replaced by none.
        Return WritePrivateProfileSection(Section, String.Empty, FileName)
    End Function

    ''' <summary>
    ''' A section counts as existing only when the API copied at least one character, so a header
    ''' with no entries reads as absent.
    ''' </summary>
    Public Function SectionExists(ByVal Section As String, ByVal FileName As String) As Boolean
        Dim sTemp As String = New String(" "c, 4096)
        Dim iResult As UInteger
        iResult = GetPrivateProfileSection(Section, sTemp, 4096, FileName)
        Return (iResult > 0)
    End Function

    ''' <summary>
    ''' Appends to Keys rather than replacing it, so the caller must pass an initialized array, as
    ''' Globals does with bound -1, because Keys.Length is always read. Entries already in the array
    ''' are kept and count toward the result.
    ''' </summary>
    Public Function SectionKeys(ByVal Section As String, ByVal FileName As String, ByRef Keys() As String) As Boolean
        ' Nulls are used as fill so that, once the copied data runs out, the next IndexOf finds a
        ' null at position 0 and the loop ends.
        Dim sReturnString As String = New String(Chr(0), 4096)
        GetPrivateProfileSection(Section, sReturnString, 4096, FileName)

        Do
            ' A buffer holding 1A=Engine, null, 2B=Body, null gives 1A, then 2B, then a null at
            ' position 0 that stops the loop.
            Dim p As Integer = sReturnString.IndexOf(Chr(0))
            If p = 0 Then Exit Do
            Dim s As String = sReturnString.Substring(0, p)
            sReturnString = sReturnString.Substring(p + 1)
            p = s.IndexOf("="c)
            ' The check p > 0 drops entries with no equals sign or with nothing before it. Only
            ' the trimmed key is kept and the value is discarded.
            If p > 0 Then
                s = s.Substring(0, p).Trim
                ReDim Preserve Keys(Keys.Length)
                Keys(Keys.Length - 1) = s
            End If
        Loop

        Return (Keys.Length > 0)
    End Function

    ''' <summary>
    ''' Like SectionKeys, this appends names and needs a non-Nothing array. When the API returns
    ''' nothing, though, it resets Sections to empty.
    ''' </summary>
    Public Function INISections(ByVal FileName As String, ByRef Sections() As String) As Boolean
        Dim sReturnString As String = New String(" "c, 4096)
        Dim p As Integer
        Dim iResult As UInteger
        Dim sTmp As String
        ' Passing 0 selects the Integer overload, so the buffer receives all section names
        ' separated by nulls. It is closed by an extra null, which is the null at position 0 that
        ' ends the loop.
        iResult = GetPrivateProfileString(0, String.Empty, String.Empty, _
          sReturnString, 4096, FileName)
        If iResult > 0 Then
            While True
                p = sReturnString.IndexOf(ControlChars.NullChar)
                If p = 0 Then Exit While
                sTmp = sReturnString.Substring(0, p)
                sReturnString = sReturnString.Substring(p + 1)
                ReDim Preserve Sections(Sections.Length)
                Sections(Sections.Length - 1) = sTmp
            End While
        Else
            ReDim Sections(-1)
        End If

        Return (Sections.Length > 0)
    End Function

End Module
