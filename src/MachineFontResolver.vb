Imports PdfSharp.Fonts

''' <summary>
''' Serves PDFsharp the machine's TrueType font for each face it asks for, the file that fontconfig
''' matches to the family and style (Courier New is Liberation Mono on Debian).
''' </summary>
Public Class MachineFontResolver
    Implements IFontResolver

    Public Function ResolveTypeface(ByVal familyName As String, ByVal isBold As Boolean, ByVal isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
        Return New FontResolverInfo(familyName & If(isBold, ":bold", "") & If(isItalic, ":italic", ""))
    End Function

    Public Function GetFont(ByVal faceName As String) As Byte() Implements IFontResolver.GetFont
        Dim fcMatch As New Process()
        fcMatch.StartInfo = New ProcessStartInfo("fc-match", "-f %{file} """ & faceName & """")
        fcMatch.StartInfo.UseShellExecute = False
        fcMatch.StartInfo.RedirectStandardOutput = True
        fcMatch.Start()
        Dim fontFile As String = fcMatch.StandardOutput.ReadToEnd()
        fcMatch.WaitForExit()
        Return IO.File.ReadAllBytes(fontFile)
    End Function
End Class
