Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Reads a plug-in file (*.sybedexplugin), an INI file: key=value lines under [info] (title,
''' info) and [input] (title1, type1, value1, varname1, range1, ...), and script blocks. A script
''' block is a section named by its type, [matlabstart] or [matlab], and holds every line up to
''' the next section, so a script can run over many lines. Section and key names are matched
''' without regard to case, as in other INI files.
''' </summary>
Public Class IniFile
    Private ReadOnly m_Lines() As String

    Public Sub New(ByVal sFile As String)
        m_Lines = File.ReadAllLines(sFile)
    End Sub

    ''' <summary>
    ''' The name of the section that a line opens ("[name]" alone on the line), or Nothing. Script
    ''' lines such as "[r, c] = size(im);" open no section.
    ''' </summary>
    Private Shared Function SectionName(ByVal sLine As String) As String
        Dim m As Match = Regex.Match(sLine.Trim(), "^\[(\w+)\]$")
        If m.Success Then Return m.Groups(1).Value
        Return Nothing
    End Function

    ''' <summary>
    ''' The value of key in section with the spaces around it removed, or sDefault when the
    ''' section has no such key.
    ''' </summary>
    Public Function GetString(ByVal sSection As String, ByVal sKey As String, ByVal sDefault As String) As String
        Dim sCurrent As String = Nothing
        For Each sLine As String In m_Lines
            Dim sName As String = SectionName(sLine)
            If sName IsNot Nothing Then
                sCurrent = sName
            ElseIf String.Equals(sCurrent, sSection, StringComparison.OrdinalIgnoreCase) Then
                Dim i As Integer = sLine.IndexOf("="c)
                If i > 0 AndAlso String.Equals(sLine.Substring(0, i).Trim(), sKey, StringComparison.OrdinalIgnoreCase) Then
                    Return sLine.Substring(i + 1).Trim()
                End If
            End If
        Next
        Return sDefault
    End Function

    ''' <summary>
    ''' Fills Scripts(1 To ScriptCount) with the file's script blocks in file order (their lines
    ''' joined by vbCrLf, blank lines at the end dropped) and ScriptTypes with their section
    ''' names. Every section other than info and input is a script block.
    ''' </summary>
    Public Sub GetSource(ByRef Scripts() As String, ByRef ScriptTypes() As String, ByRef ScriptCount As Integer)
        Dim bScript As Boolean = False
        ScriptCount = 0
        For Each sLine As String In m_Lines
            Dim sName As String = SectionName(sLine)
            If sName IsNot Nothing Then
                bScript = LCase(sName) <> "info" And LCase(sName) <> "input"
                If bScript Then
                    ScriptCount += 1
                    ScriptTypes(ScriptCount) = sName
                    Scripts(ScriptCount) = ""
                End If
            ElseIf bScript Then
                Scripts(ScriptCount) = Scripts(ScriptCount) & sLine & vbCrLf
            End If
        Next
        For i As Integer = 1 To ScriptCount
            Scripts(i) = Scripts(i).TrimEnd(ControlChars.Cr, ControlChars.Lf)
        Next
    End Sub
End Class
