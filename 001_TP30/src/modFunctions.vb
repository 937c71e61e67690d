Public Module modFunctions
    ''' <summary>
    ''' The value of key in [section] of an INI file (names compared without case), or
    ''' defaultValue when the file, the section or the key is missing.
    ''' </summary>
    Public Function ReadIni(file As String, section As String, key As String, defaultValue As String) As String
        If Not IO.File.Exists(file) Then Return defaultValue
        Dim inSection As Boolean = False
        For Each line As String In IO.File.ReadAllLines(file)
            Dim text As String = line.Trim()
            If text.StartsWith("[") AndAlso text.EndsWith("]") Then
                inSection = String.Equals(text.Substring(1, text.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase)
            ElseIf inSection AndAlso text.Contains("=") Then
                Dim parts() As String = text.Split(New Char() {"="c}, 2)
                If String.Equals(parts(0).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return parts(1).Trim()
            End If
        Next
        Return defaultValue
    End Function
End Module
