' Writes the dictionary display as HTML files in a temp folder under the user's Documents folder.
' WriteMainHtml first calls GetHtmlDir, which creates the folder and refreshes its stylesheet. It
' then reads the shared header into Header and sets HtmlFileName. Next it calls WriteContentHtml
' to write the character entry page. Finally it completes main.html, which holds buttons for
' several online dictionaries and an iframe that shows the entry. WriteContentHtml depends on
' Header and HtmlFileName being set beforehand and reads the shared character fields such as Zi
' and isFindZi. StrToUnicode and UnicodeToStr convert between characters and their code values.
Imports System.IO

Module Whtml
    Public Header As String
    ''' <summary>
    ''' A missing file yields an empty string instead of an exception, so a missing header just
    ''' leaves the pages without one.
    ''' </summary>
    Function ReadFile(filePath As String) As String
        If File.Exists(filePath) Then
            Using reader As New StreamReader(filePath)
                Return reader.ReadToEnd()
            End Using
        Else
            Return String.Empty
        End If
    End Function

    Public Sub GetHtmlDir()
        Dim mydoc As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        ' The result mixes "\" and "/" separators, which Windows accepts. CreateDirectory does
        ' nothing if the folder already exists.
        HtmlDirectory = Path.Combine(mydoc, "html/temp")
        Directory.CreateDirectory(HtmlDirectory)

        ' Any old copy is removed first, so the folder always gets the current stylesheet from
        ' DataDir.
        If File.Exists($"{HtmlDirectory}\mystyle.css") Then
            File.Delete($"{HtmlDirectory}\mystyle.css")
        End If
        FileCopy($"{DataDir}html\mystyle.css", $"{HtmlDirectory}\mystyle.css")
    End Sub

    Public Sub WriteMainHtml()
        GetHtmlDir()
        Dim writer As New StreamWriter($"{HtmlDirectory}\main.html")
        Header = ReadFile($"{DataDir}html\myheader.txt")
        writer.WriteLine(Header)

        ' Must be set before WriteContentHtml, which writes to this name, and before the iframe
        ' below, which points to it.
        HtmlFileName = "content.html"
        WriteContentHtml()

        writer.WriteLine("<input type = 'text' id='urlInput' placeholder='请输入网址...'>")
        writer.WriteLine("<button onclick = ""loadURL(document.getElementById('urlInput').value)"" > 访问</button>")

        writer.WriteLine($"<Button onclick = ""loadURL('https://www.zdic.net/hans/{Zi}')"" > 汉典</button>")
        writer.WriteLine($"<button onclick = ""loadURL('https://qxk.bnu.edu.cn/#/danziDetail/49c12ccb-35cc-437b-af4a-3fe126df8fca/{Zi}/22d3af76-1ffe-46da-8c28-40e7dfe6b8d2/0')"" > 全息</button>")
        ' This site takes the hex code instead of the character itself, so 字 is passed as "5B57".
        writer.WriteLine($"<button onclick = ""loadURL('http://www.yedict.com/zscontent.asp?uni={StrToUnicode(Zi)}')"" > 字海</button>")
        writer.WriteLine($"<Button onclick = ""loadURL('https://zi.tools/zi/{Zi}')"" > 字统</button>")

        writer.WriteLine($"<iframe src='{HtmlFileName}' name='content' noresize>")

        writer.Close()
    End Sub

    Public Sub WriteContentHtml()
        Dim writer As New StreamWriter($"{HtmlDirectory}\{HtmlFileName}")
        writer.WriteLine(Header)'头文件
        writer.WriteLine("<body>")

        ' isFindZi chooses between the full entry and the not-found message below.
        If isFindZi = True Then
            ' Only Zi and, in the else branch, ZiFu are HTML-encoded. The other fields are written
            ' as stored.
            Dim ziText As String = System.Net.WebUtility.HtmlEncode(Zi)
            writer.WriteLine($"<a href='{ziText}'> {DengJi}字</a> <br />")
            writer.WriteLine($"<div class='甲骨'>{ziText}</div>")
            writer.WriteLine($"<div class='金文'>{ziText}</div>")
            writer.WriteLine($"<div class='小篆'>{ziText}</div>")
            writer.WriteLine($"<div class='隶书'>{FanTiZi}</div>")
            writer.WriteLine($"<div class='理据'>{ziText} </div><br />")

            If Len(Picture) > 0 Then
                writer.WriteLine($"<img src='https://media.example/multimedia/{Picture}' alt='图片'>")
            End If

            If Len(Video) > 0 Then
                ' Takes the text after the last dot, or the whole name when there is no dot,
                ' uppercases it and looks for it in the list. For example, "clip.mov" gives "MOV",
                ' which is found. Every accepted file is tagged as video/mp4.
                If InStr("MP4/WMV/AVI/MOV", UCase(Mid(Video, InStrRev(Video, ".") + 1))) > 0 Then
                    writer.WriteLine($"<video  controls> <source src='{DataDir}multimedia\{Video}' type='video/mp4'><br />")
                    writer.WriteLine("浏览器不支持字典视频播放。</video>")
                End If
            End If

            writer.WriteLine($"<br />造字法：{ZaoZiFa} <br />")
            writer.WriteLine($"本义：{BenYi} <br />")

            If Len(BeiZhu) > 0 Then
                writer.WriteLine($"备注：{BeiZhu} <br />")
            End If

            ' Each block is a collapsible details element. Its summary shows the shared feature,
            ' and its body lists the related characters.
            writer.WriteLine($"<div class='block'>{vbCrLf}<details>{vbCrLf}<summary>拼音：<span style='font-family:serif;'>{PinYin}</span></summary>{vbCrLf}<p>")
            writer.WriteLine($"{SamePYZi}")
            writer.WriteLine("</p></details></div>")

            writer.WriteLine($"<div class='block'>{vbCrLf}<details>{vbCrLf}<summary>意符：{YiFu}</summary>{vbCrLf}<p>")
            writer.WriteLine($"{SameYFZi}")
            writer.WriteLine("</p></details></div>")


            ' The sound-component block is written only when ShengFu has text. The
            ' meaning-component and component blocks are always written.
            If Len(ShengFu) > 0 Then
                writer.WriteLine($"<div class='block'>{vbCrLf}<details>{vbCrLf}<summary>声符：{ShengFu}</summary>{vbCrLf}<p>")
                writer.WriteLine($"{SameSFZi}")
                writer.WriteLine("</p></details></div>")
            End If

            writer.WriteLine($"<div class='block'>{vbCrLf}<details>{vbCrLf}<summary>部件：<div class='部件'>{BuJian}</div></summary>{vbCrLf}<p>")
            writer.WriteLine($"{SameBJZi}")
            writer.WriteLine("</p></details></div>")

            writer.WriteLine($"<div class='block'>{vbCrLf}<details>{vbCrLf}<summary>词汇等级表</summary>{vbCrLf}<p>")
            ' Each level line appears only when it has words, but the surrounding block is written
            ' even when all seven are empty.
            If Len(words1) > 0 Then
                writer.WriteLine($"一级词：{words1}<br />")
            End If
            If Len(words2) > 0 Then
                writer.WriteLine($"二级词：{words2}<br />")
            End If
            If Len(words3) > 0 Then
                writer.WriteLine($"三级词：{words3}<br />")
            End If
            If Len(words4) > 0 Then
                writer.WriteLine($"四级词：{words4}<br />")
            End If
            If Len(words5) > 0 Then
                writer.WriteLine($"五级词：{words5}<br />")
            End If
            If Len(words6) > 0 Then
                writer.WriteLine($"六级词：{words6}<br />")
            End If
            If Len(words79) > 0 Then
                writer.WriteLine($"七～九级词：{words79}<br />")
            End If
            writer.WriteLine("</p></details></div>")

            ' The ID is the text between "video/" and the first "?". For example, a Video holding
            ' "…/video/BVabc?p=1" gives s1 just after the slash and bvid "BVabc". Without "video/"
            ' or a "?" after it, bvid stays empty and no player is written.
            If InStr(UCase(Video), "BILI") > 0 Then
                Dim bvid As String = ""
                Dim s1 As Integer = InStr(Video, "video/")
                If s1 > 0 Then
                    s1 += 6
                End If
                Dim s2 = InStr(Video, "?")
                If s1 > 0 AndAlso s2 > s1 Then
                    bvid = Mid(Video, s1, s2 - s1)
                End If
                If bvid <> "" Then
                    writer.WriteLine($"<iframe src='https://player.bilibili.com/player.html?isOutside=true&bvid={bvid}&p=1' scrolling='no' border='0' frameborder='no' framespacing='0' allowfullscreen='true'></iframe>")
                End If
            End If
        Else
            writer.WriteLine($"对不起，'{System.Net.WebUtility.HtmlEncode(ZiFu)}' 不在《国际中文教育中文水平等级标准》的3000字表中。")
        End If

        writer.WriteLine("</body>")
        writer.WriteLine("</html>")
        writer.Close()
    End Sub

    ''' <summary>
    ''' Encodes each UTF-16 code unit, so a character outside the BMP gives two entries. The string
    ''' is little-endian, so byte i+1 is the high byte. 字 (U+5B57) is stored as 57 5B and gives
    ''' "5B57", or "&amp;#23383" when Hex is False. Entries are joined by ";".
    ''' </summary>
    Public Function StrToUnicode(source As String, Optional Hex As Boolean = True) As String
        Dim byteArray As Byte() = System.Text.Encoding.Unicode.GetBytes(source)
        Dim destination As String = ""
        Dim rstr As String
        For i = 0 To byteArray.Count - 1 Step 2
            If (Hex) Then
                ' Writes the high byte first, so the code reads in normal order.
                destination &= $"{byteArray(i + 1).ToString("x2")}{byteArray(i).ToString("x2")};"
            Else
                ' The two bytes rebuild the code value as a decimal number. Byte times Integer is
                ' evaluated as Integer, so 0x5B*256+0x57 gives 23383 without overflow.
                destination &= "&#" & byteArray(i + 1) * 256 + byteArray(i) & ";"
            End If
        Next
        rstr = destination.ToUpper
        ' Drops the trailing ";". The source must be non-empty, since an empty string would pass
        ' -1 to Left.
        rstr = Left(rstr, Len(rstr) - 1)
        Return rstr

    End Function

    Public Function UnicodeToStr(source As String) As String
        ' Matches only hex references with exactly four digits and a closing ";". Decimal
        ' references and other lengths are left unchanged.
        Dim r As New System.Text.RegularExpressions.Regex("&#x([0-9A-F]{4});", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Compiled)
        ' Turns the four captured digits into a 16-bit value and then into a character, so
        ' "&#x5B57;" becomes 字.
        Return r.Replace(source, Function(match) $"{Convert.ToChar(Convert.ToUInt16(match.Result("$1"), 16))}")
    End Function


End Module
