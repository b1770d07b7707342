' STAND-IN: a small replacement for the outside PinYinConverter library's ChineseChar, which no
' package registry here serves. It holds only the members that DLL_Personal_Setting calls and reads
' Debian's Unicode Han database (package unicode-data) at run time: kMandarin readings from
' Unihan_Readings.txt.bz2 and kTotalStrokes from Unihan_IRGSources.txt.bz2.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports ICSharpCode.SharpZipLib.BZip2

Public Class ChineseChar
    Const UNIHAN_FOLDER As String = "/usr/share/unicode/"

    Shared ReadOnly mPinyins As Dictionary(Of Char, String()) = ReadField("Unihan_Readings.txt.bz2", "kMandarin")
    Shared ReadOnly mStrokes As Dictionary(Of Char, String()) = ReadField("Unihan_IRGSources.txt.bz2", "kTotalStrokes")

    ReadOnly mChar As Char

    Public Sub New(ByVal c As Char)
        If Not IsValidChar(c) Then Throw New NotSupportedException("Not a Chinese character: " & c)
        mChar = c
    End Sub

    Public Shared Function IsValidChar(ByVal c As Char) As Boolean
        Return mPinyins.ContainsKey(c)
    End Function

    ''' <summary>
    ''' The total stroke count; where Unihan gives two, the first.
    ''' </summary>
    Public ReadOnly Property StrokeNumber As Short
        Get
            Dim sValues() As String = Nothing
            If mStrokes.TryGetValue(mChar, sValues) Then Return Short.Parse(sValues(0))
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' The readings in upper case with the tone as a last digit (5 for the neutral tone), e.g.
    ''' "ZHONG1". ü is written V.
    ''' </summary>
    Public ReadOnly Property Pinyins As ReadOnlyCollection(Of String)
        Get
            Return Array.AsReadOnly(Array.ConvertAll(mPinyins(mChar), AddressOf sToneNumbered))
        End Get
    End Property

    Private Shared Function sToneNumbered(ByVal psReading As String) As String
        Dim sb As New StringBuilder
        Dim iTone As Integer = 5
        For Each c As Char In psReading.Normalize(NormalizationForm.FormD)
            Select Case AscW(c)
                Case &H304 : iTone = 1
                Case &H301 : iTone = 2
                Case &H30C : iTone = 3
                Case &H300 : iTone = 4
                Case &H308 : sb(sb.Length - 1) = "V"c
                Case Else
                    If CharUnicodeInfo.GetUnicodeCategory(c) <> UnicodeCategory.NonSpacingMark Then sb.Append(Char.ToUpperInvariant(c))
            End Select
        Next
        Return sb.ToString() & iTone
    End Function

    ''' <summary>
    ''' Reads one field of a Unihan file into a map from character to its space-separated values.
    ''' Characters outside the Basic Multilingual Plane do not fit a Char and are left out.
    ''' </summary>
    Private Shared Function ReadField(ByVal psFile As String, ByVal psField As String) As Dictionary(Of Char, String())
        Dim dict As New Dictionary(Of Char, String())
        Using rd As New StreamReader(New BZip2InputStream(File.OpenRead(UNIHAN_FOLDER & psFile)), Encoding.UTF8)
            Dim sLine As String = rd.ReadLine()
            While sLine IsNot Nothing
                Dim sParts() As String = sLine.Split(ControlChars.Tab)
                If sParts.Length = 3 AndAlso sParts(1) = psField AndAlso sParts(0).Length = 6 Then
                    dict(ChrW(Convert.ToInt32(sParts(0).Substring(2), 16))) = sParts(2).Split(" "c)
                End If
                sLine = rd.ReadLine()
            End While
        End Using
        Return dict
    End Function

End Class
