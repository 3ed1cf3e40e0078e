''' <summary>The parts of an e-mail message that AddEmailColumns writes to the table.</summary>
Public Class EmailDetails
    ''' <summary>
    ''' Every field starts as "", so a header or body the message lacks comes back empty rather than
    ''' Nothing.
    ''' </summary>
    Public Subject As String = ""
    Public FromEmail As String = ""
    Public ToEmail As String = ""
    Public TextBody As String = ""
End Class

''' <summary>
''' Reads RFC 822 message text (headers, a blank line, the body; multipart bodies give their first
''' text/plain part, or their text/html part as plain text) and turns HTML into plain text.
''' </summary>
Public Class CdoWrapper

    ''' <summary>
    ''' SplitPart separates the headers from the body. The three address and subject headers get
    ''' their encoded words decoded, and PartText picks and decodes the body text.
    ''' </summary>
    Public Shared Function GetMessageDetails(ByVal rfc822 As String) As EmailDetails
        Dim headers As Dictionary(Of String, String) = Nothing
        Dim body As String = SplitPart(rfc822, headers)
        Dim details As New EmailDetails
        details.Subject = DecodeWords(Header(headers, "subject"))
        details.FromEmail = DecodeWords(Header(headers, "from"))
        details.ToEmail = DecodeWords(Header(headers, "to"))
        details.TextBody = PartText(headers, body)
        Return details
    End Function

    Public Shared Function HtmlToPlainText(ByVal html As String) As String
        ' The lazy match with the backreference removes each script or style block together with
        ' its contents, and Singleline lets it span lines. It must run before the generic tag
        ' strip, or their inner text would survive.
        Dim text As String = Regex.Replace(html, "<(script|style)[^>]*>.*?</\1\s*>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        ' Block-ending tags become line breaks before all tags are removed, so paragraphs and rows
        ' stay on separate lines.
        text = Regex.Replace(text, "<br\s*/?>|</p\s*>|</div\s*>|</li\s*>|</tr\s*>|</h\d\s*>", vbCrLf, RegexOptions.IgnoreCase)
        text = Regex.Replace(text, "<[^>]*>", "")
        ' Entities are decoded only after tags are stripped, so an encoded "&lt;b&gt;" stays as
        ' text instead of being removed as a tag.
        text = System.Net.WebUtility.HtmlDecode(text)
        ' Runs of spaces, tabs and no-break spaces, including decoded &nbsp;, collapse to one
        ' space. The next step trims spaces around each line break.
        text = Regex.Replace(text, "[ \t\u00A0]+", " ")
        text = Regex.Replace(text, " *(\r?\n) *", vbCrLf)
        ' Three or more consecutive CRLFs shrink to two, leaving at most one empty line.
        Return Regex.Replace(text, "(\r\n){3,}", vbCrLf & vbCrLf).Trim()
    End Function

    ' Splits a message or body part at its first blank line; folded header lines are joined.
    Private Shared Function SplitPart(ByVal text As String, ByRef headers As Dictionary(Of String, String)) As String
        ' Case-insensitive keys let Header find "Subject" as "subject". A repeated header name
        ' keeps only its last value.
        headers = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim lines As String() = text.Replace(vbCrLf, vbLf).Split(ControlChars.Lf)
        Dim i As Integer = 0
        Dim last As String = Nothing
        While i < lines.Length AndAlso lines(i) <> ""
            Dim line As String = lines(i)
            ' A line starting with a space or tab continues the previous header and is appended
            ' with a single space. Before any header it is dropped.
            If (line.StartsWith(" ") OrElse line.StartsWith(vbTab)) AndAlso last IsNot Nothing Then
                headers(last) &= " " & line.Trim()
            ElseIf line.IndexOf(":") > 0 Then
                ' A line with no colon, or one starting with a colon, is ignored.
                last = line.Substring(0, line.IndexOf(":")).Trim()
                headers(last) = line.Substring(line.IndexOf(":") + 1).Trim()
            End If
            i += 1
        End While
        ' For "A: 1\n\nhi" the lines are [A: 1, "", hi] and i ends at 1, so the body is "hi". With
        ' no blank line the body is empty.
        Return String.Join(vbCrLf, lines, Math.Min(i + 1, lines.Length), lines.Length - Math.Min(i + 1, lines.Length))
    End Function

    Private Shared Function Header(ByVal headers As Dictionary(Of String, String), ByVal name As String) As String
        Return If(headers.ContainsKey(name), headers(name), "")
    End Function

    Private Shared Function PartText(ByVal headers As Dictionary(Of String, String), ByVal body As String) As String
        Dim contentType As String = Header(headers, "content-type").ToLower()
        If contentType.StartsWith("multipart/") Then
            Dim boundary As Match = Regex.Match(Header(headers, "content-type"), "boundary=""?([^"";]+)""?", RegexOptions.IgnoreCase)
            ' With no boundary parameter the body is decoded below as one single part.
            If boundary.Success Then
                Dim html As String = Nothing
                For Each part As String In body.Split(New String() {"--" & boundary.Groups(1).Value}, StringSplitOptions.None)
                    ' The segment starting with "--" is what follows the closing delimiter.
                    If part.StartsWith("--") OrElse part.Trim() = "" Then Continue For
                    Dim partHeaders As Dictionary(Of String, String) = Nothing
                    Dim partBody As String = SplitPart(part.TrimStart(ControlChars.Cr, ControlChars.Lf), partHeaders)
                    Dim partType As String = Header(partHeaders, "content-type").ToLower()
                    ' A part with no content type counts as plain text. A nested multipart part
                    ' recurses, and the first such match returns at once.
                    If partType = "" OrElse partType.StartsWith("text/plain") OrElse partType.StartsWith("multipart/") Then
                        Return PartText(partHeaders, partBody)
                    ElseIf partType.StartsWith("text/html") AndAlso html Is Nothing Then
                        html = PartText(partHeaders, partBody)
                    End If
                Next
                ' Only the first text/html part is kept, and it is used only when no plain part
                ' was found.
                Return If(html, "")
            End If
        End If
        Dim text As String = Decode(body, Header(headers, "content-transfer-encoding"), Charset(contentType))
        If contentType.StartsWith("text/html") Then text = HtmlToPlainText(text)
        Return text.Trim()
    End Function

    Private Shared Function Charset(ByVal contentType As String) As Encoding
        ' Unknown charset names throw ArgumentException, which falls through to UTF-8.
        Dim m As Match = Regex.Match(contentType, "charset=""?([^"";]+)""?")
        Try
            If m.Success Then Return Encoding.GetEncoding(m.Groups(1).Value)
        Catch ex As ArgumentException
        End Try
        Return Encoding.UTF8
    End Function

    Private Shared Function Decode(ByVal body As String, ByVal transferEncoding As String, ByVal enc As Encoding) As String
        ' Any other transfer encoding, or none, returns the body unchanged.
        Select Case transferEncoding.Trim().ToLower()
            Case "base64"
                Return enc.GetString(Convert.FromBase64String(Regex.Replace(body, "\s", "")))
            Case "quoted-printable"
                Return QuotedPrintable(body, enc)
            Case Else
                Return body
        End Select
    End Function

    Private Shared Function QuotedPrintable(ByVal text As String, ByVal enc As Encoding) As String
        ' Soft line breaks ("=" at a line end) are removed, joining the wrapped lines.
        text = Regex.Replace(text, "=\r?\n", "")
        Dim bytes As New List(Of Byte)
        Dim i As Integer = 0
        While i < text.Length
            ' "=" followed by two hex digits becomes one byte. With UTF-8, "caf=C3=A9" gives bytes
            ' 63 61 66 C3 A9, which decode to "café" only because the bytes are decoded together
            ' at the end.
            If text(i) = "="c AndAlso i + 2 < text.Length AndAlso Uri.IsHexDigit(text(i + 1)) AndAlso Uri.IsHexDigit(text(i + 2)) Then
                bytes.Add(Convert.ToByte(text.Substring(i + 1, 2), 16))
                i += 3
            Else
                bytes.AddRange(enc.GetBytes(text(i).ToString()))
                i += 1
            End If
        End While
        Return enc.GetString(bytes.ToArray())
    End Function

    ' Encoded words in headers: =?charset?B?...?= and =?charset?Q?...?=.
    Private Shared Function DecodeWords(ByVal text As String) As String
        Return Regex.Replace(text, "=\?([^?]+)\?([BbQq])\?([^?]*)\?=",
            Function(m As Match)
                Dim enc As Encoding = Charset("charset=" & m.Groups(1).Value)
                If m.Groups(2).Value.ToUpper() = "B" Then Return enc.GetString(Convert.FromBase64String(m.Groups(3).Value))
                ' In the Q form "_" stands for a space, so it is replaced before quoted-printable
                ' decoding.
                Return QuotedPrintable(m.Groups(3).Value.Replace("_", " "), enc)
            End Function)
    End Function
End Class
