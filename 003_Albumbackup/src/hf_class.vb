' Shared helper routines with no instance state. They build inline alert and close scripts, cut
' and quote-double text for SQL literals, and produce MD5 hex digests. They also strip HTML tags,
' size images and thumbnails, render page-navigation links, spell amounts in Chinese numerals,
' encode cookie text, split files into numbered chunks with a manifest, and reset stored data. The
' members are independent except for a few chains: the three alert variants share JsString,
' SplitFile writes its manifest through WriteTextToFile, sjjc_md5 hashes through GETMD5_utf8, and
' the three timestamp readers fall back to shiqu_time when their table is empty.
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Drawing.Imaging
Imports Newtonsoft.Json
Imports System.Net.Sockets

Public Class hf_class
    ''' <summary>
    ''' JsonConvert.ToString with a single-quote delimiter and EscapeHtml yields a complete
    ''' single-quoted JavaScript literal. In it, quotes, backslashes, line breaks and HTML-sensitive
    ''' characters such as &lt; and &gt; are escaped, so the text cannot end the surrounding script
    ''' block. Nothing becomes ''.
    ''' </summary>
    Private Shared Function JsString(ByVal s As String) As String
        Return JsonConvert.ToString(If(s, ""), "'"c, StringEscapeHandling.EscapeHtml)
    End Function
    Public Shared Function alert(ByVal str As String) As String
        Return "<script language=javascript>alert(" & JsString(str) & ")</script>"
    End Function
    Public Shared Function alert_close(ByVal str As String) As String
        Return "<script language=javascript>alert(" & JsString(str) & ");window.close();</script>"
    End Function
    ''' <summary>
    ''' function_name is emitted verbatim after the alert as its own statement, so the caller must
    ''' pass complete script text such as a call expression with parentheses.
    ''' </summary>
    Public Shared Function alert_execut_orther_js(ByVal str As String, ByVal function_name As String) As String
        Return "<script language=javascript>alert(" & JsString(str) & ");" & function_name & ";</script>"
    End Function
    Public Shared Function close() As String
        Return "<script language=javascript>window.close();</script>"
    End Function

    ''' <summary>
    ''' IsNumeric accepts decimals, and CInt rounds them half to even: "12.5" returns "12" and
    ''' "13.5" returns "14". A numeric value beyond the Integer range makes CInt throw, and
    ''' non-numeric or empty input returns "".
    ''' </summary>
    Public Shared Function check(ByVal str As String) As String
        If IsNumeric(str) Then
            Return CInt(str)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Cuts to the first cd characters and only then doubles single quotes, so the result can be
    ''' longer than cd: "it's" with cd 4 gives "it''s". Nothing and "" both give "" because VB
    ''' string comparison treats Nothing as empty.
    ''' </summary>
    Public Shared Function midkz(ByVal aa As String, ByVal cd As Integer) As String
        If aa <> "" And IsNothing(aa) = False Then
            midkz = Replace(Mid(aa, 1, cd), "'", "''")
        Else
            midkz = ""
        End If
    End Function
    ''' <summary>
    ''' Same cutting and quote doubling as midkz, but empty or Nothing input yields the text null
    ''' instead of an empty string.
    ''' </summary>
    Public Shared Function int(ByVal aa As String, ByVal cd As Integer) As String
        If aa <> "" And IsNothing(aa) = False Then
            int = Replace(Mid(aa, 1, cd), "'", "''")
        Else
            int = "null"
        End If
    End Function

    ''' <summary>
    ''' Encodes the text as GB2312 before hashing, so for non-ASCII input the digest differs from
    ''' GETMD5_utf8. Pure ASCII text gives the same 32-character lower-case hex string from both.
    ''' </summary>
    Public Shared Function GETMD5(ByVal s As String) As String
        Dim m As New MD5CryptoServiceProvider   '创建MD5对象 
        Dim result As New System.Text.StringBuilder(32) '一个用于构造MD5加密后的结果字符串 
        Dim bys As Byte()
        '加密后得到MD5字节数组，需要注意的是，不能使用字符串的ToCharArray()方法, 
        '因为m.ComputeHash接受的参数是一个Byte数组，将字符串转化为字符数组的方法常用的一般有两种，
        '一种是使用Byte转换：其二种加密前的设置：编码(Encoding);UTF8,Unicode,ASCII,GB2312等 
        bys = m.ComputeHash(System.Text.Encoding.GetEncoding("gb2312").GetBytes(s))
        For i As Integer = 0 To bys.Length - 1
            ' ToString("x") drops leading zeros, so PadLeft restores two digits per byte: byte 10
            ' becomes "a" and then "0a", keeping the result at 32 characters.
            result.Append(bys(i).ToString("x").PadLeft(2, "0"))
            '需要注意一点，要得到和PHP加密相同值得MD5字符串的话，必须使用Byte.ToString("x")
        Next
        Return result.ToString()
    End Function
    ''' <summary>
    ''' Identical to GETMD5 except the bytes come from UTF-8; sjjc_md5 relies on this variant.
    ''' </summary>
    Public Shared Function GETMD5_utf8(ByVal s As String) As String
        Dim m As New MD5CryptoServiceProvider   '创建MD5对象 
        Dim result As New System.Text.StringBuilder(32) '一个用于构造MD5加密后的结果字符串 
        Dim bys As Byte()
        '加密后得到MD5字节数组，需要注意的是，不能使用字符串的ToCharArray()方法, 
        '因为m.ComputeHash接受的参数是一个Byte数组，将字符串转化为字符数组的方法常用的一般有两种，
        '一种是使用Byte转换：其二种加密前的设置：编码(Encoding);UTF8,Unicode,ASCII,GB2312等 
        bys = m.ComputeHash(System.Text.Encoding.GetEncoding("utf-8").GetBytes(s))
        For i As Integer = 0 To bys.Length - 1
            result.Append(bys(i).ToString("x").PadLeft(2, "0"))
            '需要注意一点，要得到和PHP加密相同值得MD5字符串的话，必须使用Byte.ToString("x")
        Next
        Return result.ToString()
    End Function

    ''' <summary>
    ''' Trims, doubles single quotes, and only then cuts to Count characters, so unlike midkz the
    ''' result never exceeds Count. Nothing or "" returns "".
    ''' </summary>
    Public Shared Function CutString(ByVal str As String, ByVal Count As Integer) As String
        If str <> "" Then
            Return Left(str.Trim.Replace("'", "''"), Count)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Walks the text from each "&lt;" to the next "&gt;" and takes the tag name up to the first
    ''' space or line break. The tag is dropped only when that name, with any leading "/" removed,
    ''' is in ValidTags; unknown names stay as literal text, so "a&lt;b&gt;x&lt;/b&gt;&lt;foo&gt;"
    ''' returns "ax&lt;foo&gt;". After the scan, a fixed set of office markup fragments is removed.
    ''' </summary>
    Public Shared Function RemoveHTML(ByVal strText)
        Dim blnValidTag, startPos, EndPos, SubString
        Dim strOutput As String
        Dim blnMatch, Str
        Dim ValidTags
        ValidTags = ";!--;!DOCTYPE;A;ACRONYM;ADDRESS;APPLET;AREA;B;BASE;BASEFONT;BGSOUND;BIG;BLOCKQUOTE;BODY;BR;BUTTON;CAPTION;CENTER;CITE;CODE;COL;COLGROUP;COMMENT;DD;DEL;DFN;DIR;DIV;DL;DT;EM;EMBED;FIELDSET;FONT;FORM;FRAME;FRAMESET;HEAD;H1;H2;H3;H4;H5;H6;HR;HTML;I;IFRAME;IMG;INPUT;INS;ISINDEX;KBD;LABEL;LAYER;LAGEND;LI;LINK;LISTING;MAP;MARQUEE;MENU;META;NOBR;NOFRAMES;NOSCRIPT;OBJECT;OL;OPTION;P;PARAM;PLAINTEXT;PRE;Q;S;SAMP;SCRIPT;Select;SMALL;SPAN;STRIKE;STRONG;STYLE;SUB;SUP;TABLE;TBODY;TD;TEXTAREA;TFOOT;TH;THEAD;TITLE;TR;TT;U;UL;VAR;WBR;XMP;"
        strOutput = ""
        startPos = InStr(strText, "<")
        Do While startPos > 0
            EndPos = InStr(startPos + 1, strText, ">")
            If EndPos > 0 Then
                ' CR and LF inside the tag become spaces, so a name followed by a line break is
                ' cut just like one followed by a space.
                SubString = Mid(strText, startPos + 1, EndPos - startPos - 1)
                SubString = Replace(Replace(SubString, vbCr, " "), vbLf, " ")
                Str = InStr(SubString, " ")
                If Str > 0 Then
                    SubString = Left(SubString, Str - 1)
                End If

                ' A leading slash marks a closing tag; only opening tags (blnMatch True) can
                ' trigger whole-block removal below.
                If Left(SubString, 1) = "/" Then
                    SubString = Mid(SubString, 2)
                    blnMatch = False
                Else
                    blnMatch = True
                End If

                ' Wrapping the name in semicolons forces a whole-name, case-insensitive match, so
                ' "B" does not match inside "BR" or "BODY".
                If InStr(1, ValidTags, ";" & SubString & ";", vbTextCompare) > 0 Then
                    blnValidTag = True
                    If blnMatch Then
                        ' For opening tags of these container elements the content is removed too:
                        ' EndPos moves to the ">" after the matching "</name". If no closing tag
                        ' exists, EndPos stays at the end of the text, so everything after the
                        ' opening tag is dropped.
                        If InStr(1, ";APPLET;EMBED;FRAMESET;HEAD;NOFRAMES;NOSCRIPT;OBJECT;SCRIPT;STYLE;", ";" & SubString & ";", vbTextCompare) > 0 Then
                            EndPos = Len(strText)
                            Str = InStr(startPos + 1, strText, "</" & SubString, vbTextCompare)
                            If Str > 0 Then
                                Str = InStr(Str + 1, strText, ">")
                            End If
                            If Str > 0 Then
                                EndPos = Str
                            End If
                        End If
                    End If
                Else
                    blnValidTag = False
                End If

                If blnValidTag Then
                    ' Recognized tag: keep the text before "<" and resume after EndPos, discarding
                    ' the tag or block.
                    strOutput = strOutput & Left(strText, startPos - 1)
                    strText = Mid(strText, EndPos + 1)
                Else
                    ' Unrecognized tag: keep everything through the "<" itself and rescan from the
                    ' next character, so the rest of the tag is copied as plain text.
                    strOutput = strOutput & Left(strText, startPos)
                    strText = Mid(strText, startPos + 1)
                End If
            Else
                ' A "<" with no closing ">" ends the scan; the remainder is copied unchanged.
                strOutput = strOutput & strText
                strText = ""
            End If
            startPos = InStr(strText, "<")
        Loop
        strOutput = strOutput & strText
        ' These removals run after the scan because names like "o:p" and "?xml:namespace" are not
        ' in ValidTags and therefore survive it.
        strOutput = strOutput.ToString.Replace("<?xml:namespace prefix = o ns = " & Chr(34) & "urn:schemas-microsoft-com:office:office" & Chr(34) & " />", "")
        strOutput = strOutput.ToString.Replace("mso-ascii-font-family", "")
        strOutput = strOutput.ToString.Replace("mso-hansi-font-family", "")
        strOutput = strOutput.ToString.Replace("mso-element", "")
        strOutput = strOutput.ToString.Replace("urn:schemas-microsoft-com:office", "")
        strOutput = strOutput.ToString.Replace("<o:p>", "")
        strOutput = strOutput.ToString.Replace("</o:p>", "")
        Return strOutput
    End Function

    ''' <summary>
    ''' Fits the image inside width by height keeping its aspect ratio, and never enlarges one that
    ''' already fits. It saves the result as JPEG whatever the extension of thumbnailPath, and
    ''' passes the final size back through real_width and real_height.
    ''' </summary>
    Public Shared Sub MakeThumbnail(ByVal originalImagePath As String, ByVal thumbnailPath As String, ByVal width As Integer, ByVal height As Integer, ByRef real_width As String, ByRef real_height As String)
        Dim originalImage As Image = Image.FromFile(originalImagePath)
        Dim new_width As Integer = width
        Dim new_height As Integer = height
        Dim at_x As Integer = 0
        Dim at_y As Integer = 0
        Dim o_width As Integer = originalImage.Width
        Dim o_height As Integer = originalImage.Height
        If o_width <= new_width And o_height <= new_height Then
            new_width = o_width
            new_height = o_height
        Else
            ' w is the height the image would have at the full target width, and h the width at
            ' the full target height; the Double results of "/" are rounded to Integer. For
            ' 800x600 into 200x200, w is 150 and h is 267, so the result is 200x150. For 600x800,
            ' w is 267, which is too tall, so the width becomes h, 150, giving 150x200.
            Dim w As Integer = o_height * new_width / o_width
            Dim h As Integer = o_width * new_height / o_height
            If w > new_height Then
                If h <= new_width Then
                    new_width = h
                End If
            Else
                new_height = w
            End If
        End If
        real_width = new_width
        real_height = new_height
        Dim thumbnailImage As Image = Nothing
        Dim g As Graphics = Nothing
        Try
            thumbnailImage = New Bitmap(new_width, new_height)
            g = Graphics.FromImage(thumbnailImage)
            g.InterpolationMode = Drawing2D.InterpolationMode.High
            g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            g.Clear(Color.Transparent)
            ' Draws the whole source rectangle into the new size in one call, so the scaling
            ' itself is done by DrawImage with high-quality interpolation.
            g.DrawImage(originalImage, New Rectangle(0, 0, new_width, new_height), New Rectangle(at_x, at_y, o_width, o_height), GraphicsUnit.Pixel)
            thumbnailImage.Save(thumbnailPath, System.Drawing.Imaging.ImageFormat.Jpeg)
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Image.FromFile keeps the source file locked until disposal, so the source is
            ' released here on success and on failure alike.
            originalImage.Dispose()
            If thumbnailImage IsNot Nothing Then thumbnailImage.Dispose()
            If g IsNot Nothing Then g.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Builds an HTML pager: a summary, first and previous links, a window of up to ten page
    ''' numbers, then next and last links. The current page is shown in red instead of linked. Each
    ''' link is pageName plus "?page=n" followed by tj1 verbatim, so extra query text in tj1 must
    ''' begin with "&amp;".
    ''' </summary>
    Public Shared Function Pagination(ByVal total As Integer, ByVal per As Integer, ByVal page As Integer, ByVal pageName As String, ByVal cssClass As String, ByVal tj1 As String, Optional ByVal needNum As Boolean = True, Optional ByVal showPage As Boolean = True) As String
        Dim pages As Integer = 0
        Dim countnum As Integer
        Dim nextpage As Integer = 0
        Dim back As String
        Dim prepage As Integer = 0
        Dim count As Integer
        Dim startnum As Integer = 0
        countnum = 0
        back = ""
        If page < 1 Then
            page = 1
        End If
        If total = 0 Then
            pages = 1
        Else
            ' Ceiling division: 21 items at 10 per page give 3 pages. An empty list still counts
            ' as one page, while a per of 0 with items present divides by zero.
            pages = (total + per - 1) \ per
        End If
        nextpage = page + 1
        prepage = (page - 1)
        ' The window normally runs from page-4 to page+5, slides to end at the last page, and is
        ' clamped to 1..pages. With 20 pages, page 3 shows 1 to 10, page 12 shows 8 to 17, and
        ' page 18 shows 11 to 20.
        startnum = IIf(page + 5 > pages, pages - 9, page - 4)
        countnum = IIf(page < 5, 10, page + 5)
        If startnum < 1 Then
            startnum = 1
        End If
        If pages < countnum Then
            countnum = pages
        End If
        If showPage Then
            back = "共" & pages.ToString() & "页" & total & "条,当前第" & page & "页&nbsp;&nbsp;"
        End If
        back = back + IIf(page > 1, "<a href='" & pageName & "?page=1" & tj1 & "' class='" & cssClass & "'>首页</a>&nbsp;&nbsp;<a href='" & pageName & "?page=" & prepage.ToString() & tj1 & "' class='" & cssClass & "'>上一页</a>", "首页 上一页")
        If needNum Then

            For count = startnum To countnum

                back = back + IIf(page = count, "&nbsp;&nbsp;<font color='#ff0000'>" + count.ToString() + "</font>", "&nbsp;&nbsp;<a href='" & pageName & "?page=" & count.ToString() & tj1 & "' class='" & cssClass & "'>" + count.ToString() + "</a>")
            Next
        End If
        ' Next and last are plain text only when page equals pages, so on a one-page list both
        ' ends appear unlinked.
        back = back + IIf(page <> pages, "&nbsp;&nbsp;<a href='" & pageName & "?page=" & nextpage.ToString() & tj1 & "' class='" & cssClass & "'>下一页</a>&nbsp;&nbsp;<a href='" & pageName & "?page=" & pages.ToString() & tj1 & "' class='" & cssClass & "'>末页</a>", " 下一页 末页")
        Return back
    End Function

    ''' <summary>
    ''' Spells an amount in Chinese digits with a unit after each digit. The amount is rounded to
    ''' two decimals and multiplied by 100 to get fen, and each digit takes its unit from danwei
    ''' counted from the right. For example 0.05 becomes "5", a single digit in the 分 position,
    ''' giving 五分. Empty input returns "", and text FormatNumber cannot read throws.
    ''' </summary>
    Public Shared Function rmb(ByVal num As String)
        If num = "" Then
            Return ""
        End If

        num = FormatNumber(num, 2)

        Dim rmbnum As String = "" '人民币数值类型 

        Dim i As Integer

        Dim nluojiint As Object

        Dim rmbnumber As Object

        Dim danwei As Object

        Dim num1 As Object

        Dim num1strint As Object

        Dim nluoji_int As Object

        Dim nluoji_dec As Object


        rmbnumber = "零一二三四五六七八九"

        danwei = "分角元十百千万十百千亿十百千万"

        ' The limit keeps the fen value at no more than 15 digits, one for each unit character in
        ' danwei.
        If num > 9999999999999.99# Then

            rmb = "超出范围的值"

            Exit Function

        End If

        ' Converts back to a whole number of fen, kept as text so its digits can be read one by
        ' one with Mid.
        num1 = CStr(CDbl(num) * 100.0#)

        num1strint = Len(num1)

        For i = 1 To num1strint

            nluojiint = CInt(Mid(num1, CInt(i), 1))

            nluoji_int = Mid(rmbnumber, nluojiint + 1, 1)

            ' Units are indexed from the right: the last digit gets 分, the one before 角, then 元,
            ' 十, 百 and so on.
            nluoji_dec = Mid(danwei, num1strint - i + 1, 1)

            If nluoji_int <> "零" Then

                rmbnum = rmbnum & nluoji_int & nluoji_dec

            Else

                ' In this branch the digit is always 零, so any trailing 零 is cleared before the
                ' zero is handled, which keeps runs of zeros from stacking up.
                If nluoji_dec = "亿" Or nluoji_dec = "万" Or nluoji_dec = "元" Or nluoji_int = "零" Then

                    Do While Right(rmbnum, 1) = "零"

                        rmbnum = Left(rmbnum, Len(rmbnum) - 1)
                    Loop


                End If

                ' Zeros in the 亿, 万 and 元 positions still emit their unit so the magnitude
                ' survives, except that 万 is skipped right after 亿. Zeros elsewhere emit one 零
                ' placeholder: for 10, the fen digits "1000" give 一十元零 until the trailing 零 is
                ' trimmed.
                If nluoji_dec = "亿" Or (nluoji_dec = "万" And Right(rmbnum, 1) <> "亿") Or nluoji_dec = "元" Then

                    rmbnum = rmbnum & nluoji_dec
                Else

                    ' Skips the placeholder right after a bare 亿, unless the character before it
                    ' is already 零.
                    If Left(Right(rmbnum, 2), 1) = "零" Or Right(rmbnum, 1) <> "亿" Then

                        rmbnum = rmbnum + nluoji_int
                    End If

                End If
            End If

        Next

        Do While Right(rmbnum, 1) = "零"

            rmbnum = Left(rmbnum, Len(rmbnum) - 1)
        Loop

        ' Every 元 is removed before returning, so 10 comes back as 一十.
        rmb = Replace(rmbnum.ToString, "元", "")
    End Function

    ''' <summary>
    ''' Inverse of CodeCookie: splits on "a", which never occurs in the decimal codes, and rebuilds
    ''' characters from the last piece to the first, undoing the reversal. "98a97" gives "ab". An
    ''' empty input yields one character with code 0 rather than an empty string.
    ''' </summary>
    Public Shared Function DecodeCookie(ByVal str As Object) As String
        Dim s As String = ""
        Dim inum
        Dim t
        t = Split(str, "a")
        For inum = UBound(t) - LBound(t) To 0 Step -1
            s = s & ChrW(Val(t(inum)))
        Next
        DecodeCookie = s
    End Function

    ''' <summary>
    ''' Writes each UTF-16 code as a decimal number, last character first, joined by "a": "ab"
    ''' becomes "98a97". Empty input gives "".
    ''' </summary>
    Public Shared Function CodeCookie(ByVal str As Object) As String
        Dim inum
        Dim S As String = ""
        For inum = Len(str) To 1 Step -1
            S = S & (AscW(Mid(str, inum, 1)))
            If inum <> 1 Then S = S & "a"
        Next
        CodeCookie = S
    End Function

    ''' <summary>
    ''' Turns text into HTML lines: CRLF, LF-CR and lone LF all become CR, and each CR becomes
    ''' "&lt;BR&gt;" plus CRLF. Every "%" is dropped, and at each case-insensitive "SCRIPT" only the
    ''' leading S is dropped, so "&lt;script&gt;" comes out as "&lt;cript&gt;".
    ''' </summary>
    Public Shared Function showBody(ByVal Str As String) As String
        Dim S As String = ""
        Dim s1 As String = ""
        Dim i As Integer
        ' The loop bound is fixed from the original length even though the replacements can
        ' shorten Str. Mid past the end returns "", so the extra passes add nothing.
        For i = 1 To Len(Str)
            Str = Replace(Str, vbNewLine, vbCr)
            Str = Replace(Str, vbLf & vbCr, vbCr)
            Str = Replace(Str, vbLf, vbCr)
            If Mid(Str, i, 1) <> "%" And UCase(Mid(Str, i, 6)) <> "SCRIPT" Then
                If Mid(Str, i, 1) <> vbCr Then
                    S = S + Mid(Str, i, 1)
                Else
                    s1 = s1 + S + "<BR>" + vbCrLf : S = ""
                End If
            End If
        Next
        s1 = s1 + S
        showBody = s1
    End Function

    ''' <summary>
    ''' Returns an img tag for the file under img_up/, sized like MakeThumbnail: the stored size
    ''' when it fits, otherwise scaled into width by height. A height of 0 means no height limit. A
    ''' Nothing file name returns 无图片, and a missing, empty or "0" stored width returns "".
    ''' </summary>
    Public Shared Function Picture(ByVal FileName As Object, ByVal org_width As Object, ByVal org_height As Object, ByVal width As Integer, ByVal height As Integer) As String
        If FileName Is Nothing Then
            Return "无图片"
        Else
            If org_width Is Nothing Then
                Return ""
            End If
            If org_width.ToString = "0" Or org_width.ToString = "" Then
                Return ""
            End If
            FileName = FileName.ToString
        End If
        ' The value from Now.GetHashCode changes over time, so the query string differs between
        ' calls; the three placeholders are filled by String.Format below.
        Dim HTML As String = "<img src='{0}?t=" & Now.GetHashCode() & "' width='{1}' height='{2}' border=0>"
        Dim c As String = "img_up/" + FileName
        Dim l As Integer = org_width.ToString
        Dim h As Integer = org_height.ToString
        If (l <= width And (h <= height Or height = 0)) Then
            HTML = String.Format(HTML, c, l, h)
        Else
            ' w is the height at full target width and hh the width at full target height. 800x600
            ' into 200 by 0 gives w 150, and since there is no height limit the tag is 200x150.
            Dim w As Integer = h * width / l
            Dim hh As Integer = l * height / h
            ' Only when the width-fitted height overflows a real height limit does the height take
            ' over; if hh would still be too wide, the box size itself is used.
            If w > height And height > 0 Then
                If hh > width Then
                    HTML = String.Format(HTML, c, width, height)
                Else
                    HTML = String.Format(HTML, c, hh, height)
                End If
            Else
                HTML = String.Format(HTML, c, width, w)
            End If
        End If
        Return HTML
    End Function

    ''' <summary>
    ''' Counts display width by giving each character with a code above 256 two units and all others
    ''' one: "a中" gives 3.
    ''' </summary>
    Public Shared Function LenC(ByVal ps As String) As Integer
        Dim i As Integer = 1, length As Integer
        For i = 1 To Len(ps)
            If (AscW(Mid(ps, i, 1)) > 256) Then
                length = length + 2
            Else
                length = length + 1
            End If
        Next
        Return length
    End Function

    ''' <summary>
    ''' Joins the arguments with no separator, appends GlobalPort.mdkey and hashes as UTF-8. Only
    ''' the combined text matters: ("ab","c") and ("a","bc") give the same digest, while changing
    ''' the argument order changes it.
    ''' </summary>
    Public Shared Function sjjc_md5(ByVal ParamArray args() As String) As String
        Dim ss As String = ""
        For Each s As String In args
            ss = ss + s
        Next
        ss = GETMD5_utf8(ss + GlobalPort.mdkey)
        Return ss
    End Function
    ''' <summary>
    ''' Linear scan of GlobalVariables.HostList, returning True at the first entry whose IP equals
    ''' ip.
    ''' </summary>
    Public Shared Function yh(ByVal ip As String) As Boolean
        For Each u In GlobalVariables.HostList
            If u.IP = ip Then
                Return True
            End If
        Next
        Return False
    End Function
    '检查iccProfile  判断是否存在ic格式文件
    Public Shared Function CheckICCProfile(ByVal imagePath As String) As Integer
        ' Every failure, including a missing or non-image file, becomes 2. A successful check
        ' returns 1 or 0, and the image is disposed on both of those paths.
        Try
            ' 使用 Image.FromFile 方法加载图像
            Dim img As Image = Image.FromFile(imagePath)

            ' 访问图像的属性项
            Dim propertyItems() As PropertyItem = img.PropertyItems

            ' PROPID_ICCProfile 的值为 34675
            Dim PROPID_ICCProfile As Integer = 34675
            Dim containsICCProfile As Boolean = False

            ' 检查是否存在 PROPID_ICCProfile 属性项
            For Each item As PropertyItem In propertyItems
                If item.Id = PROPID_ICCProfile Then
                    containsICCProfile = True
                    Exit For
                End If
            Next

            If containsICCProfile Then
                img.Dispose()
                Return 1 ' 存在 iccProfile
            Else
                img.Dispose()
                Return 0 ' 不存在 iccProfile
            End If
        Catch ex As Exception
            Return 2  '失败
        End Try
    End Function
    ''' <summary>
    ''' Copies the file into consecutive part_N.dat files under temp\&lt;name without extension&gt;,
    ''' relative to the working directory. It then writes wj.txt there, holding the part count, the
    ''' first part's length and the last part's length, separated by commas. Any exception returns
    ''' False; an empty file creates no part, so reading part_0's length throws and the result is
    ''' False.
    ''' </summary>
    Public Shared Function SplitFile(ByVal filePath As String) As Boolean
        Try
            ' 创建存放分割文件的目录
            Dim directoryName As String = "temp\" & Path.GetFileNameWithoutExtension(filePath)
            If Not Directory.Exists(directoryName) Then
                Directory.CreateDirectory(directoryName)
            End If

            ' 获取文件大小
            Dim fi As New FileInfo(filePath)
            Dim fileSize As Long = fi.Length

            ' 每个分割文件的大小 (3MB)
            Dim chunkSize As Long = 3 * 1024 * 1024

            ' 缓冲区大小
            Dim bufferSize As Integer = 8 * 1024 ' 8KB

            ' 读取并写入文件
            Dim buffer As Byte() = New Byte(bufferSize) {}
            Dim partNumber As Integer = 0

            Using fs As New FileStream(filePath, FileMode.Open, FileAccess.Read)
                While fs.Position < fileSize
                    ' An existing part file of the same name is overwritten by FileMode.Create.
                    Dim partFileName As String = Path.Combine(directoryName, $"part_{partNumber}.dat")
                    Using partFs As New FileStream(partFileName, FileMode.Create, FileAccess.Write)
                        Dim bytesWritten As Long = 0
                        ' The inner loop stops at chunkSize or at end of input. The outer loop
                        ' starts another part only while unread bytes remain, so no empty trailing
                        ' part is created.
                        While bytesWritten < chunkSize
                            ' buffer.Length is 8193 because New Byte(bufferSize) declares an upper
                            ' bound. When reads fill it, a part ends after 384 reads at 3146112
                            ' bytes, slightly over 3 MB; a 7 MB file then gives the manifest
                            ' "3,3146112,1047808".
                            Dim bytesRead As Integer = fs.Read(buffer, 0, buffer.Length)
                            If bytesRead = 0 Then
                                Exit While
                            End If
                            partFs.Write(buffer, 0, bytesRead)
                            bytesWritten += bytesRead
                        End While
                    End Using
                    partNumber += 1
                End While
            End Using

            Dim firstPart As String
            firstPart = Path.Combine(directoryName, $"part_{0}.dat")
            Dim fileInfo1 As New FileInfo(firstPart)
            Dim length1 As Long = fileInfo1.Length

            Dim lastPart As String = Path.Combine(directoryName, $"part_{partNumber - 1}.dat")
            Dim fileInfo2 As New FileInfo(lastPart)
            Dim length2 As Long = fileInfo2.Length

            Dim wjname As String = directoryName & "\wj.txt"
            WriteTextToFile(wjname, partNumber.ToString & "," & length1 & "," & length2)



            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' StreamWriter(path) replaces any existing file, and WriteLine adds a line break, so text read
    ''' back by ReadTextFromFile ends with a newline.
    ''' </summary>
    Public Shared Sub WriteTextToFile(ByVal filePath As String, ByVal content As String)
        ' 使用 StreamWriter 写入文本到文件
        Using writer As StreamWriter = New StreamWriter(filePath)
            writer.WriteLine(content)
        End Using
    End Sub
    ''' <summary>
    ''' A missing file is logged through clsDb.log_sc and returns "", the same result as an empty
    ''' file.
    ''' </summary>
    Public Shared Function ReadTextFromFile(ByVal filePath As String) As String
        Dim content As String = ""
        ' 检查文件是否存在
        If File.Exists(filePath) Then
            ' 使用 StreamReader 从文件中读取文本
            Using reader As StreamReader = New StreamReader(filePath)
                ' 直接读取文件中的内容
                content = reader.ReadToEnd()
            End Using
        Else
            clsDb.log_sc("File not found!")
        End If
        Return content
    End Function

    ''' <summary>
    ''' Current time in the China Standard Time zone, formatted with a 24-hour clock. The zone is
    ''' looked up by its Windows id, and FindSystemTimeZoneById throws when the system does not know
    ''' that id.
    ''' </summary>
    Public Shared Function shiqu_time() As String
        Dim nowTime As DateTime = DateTime.Now
        Dim utcTime As DateTime = nowTime.ToUniversalTime()
        Dim beijingZone As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById("China Standard Time")
        Dim beijingTime As DateTime = TimeZoneInfo.ConvertTimeFromUtc(utcTime, beijingZone)
        Return beijingTime.ToString("yyyy-MM-dd HH:mm:ss")
    End Function
    ''' <summary>
    ''' Reads the newest tbsj from bq (the limit clause returns at most one row) and returns it one
    ''' second later in the same format; a stored 23:59:59 rolls to 00:00:00 of the next day. An
    ''' empty table falls back to shiqu_time, while a NULL tbsj becomes "" and Convert.ToDateTime
    ''' throws.
    ''' </summary>
    Public Shared Function shiqu_time_new() As String
        Dim shijian As String = ""
        Dim tb As New DataTable
        Dim sql As String
        sql = "select * from bq order by tbsj desc limit 0,1"
        tb = clsDb.mytb(sql)
        If tb.Rows.Count > 0 Then
            Dim i As Integer
            For i = 0 To tb.Rows.Count - 1
                Dim dr As DataRow = tb.Rows(i)
                shijian = dr("tbsj").ToString
                dr = Nothing
            Next
            Dim time As DateTime = Convert.ToDateTime(shijian)
            Dim oneSecondLater As DateTime = time.AddSeconds(1)
            Dim reltime As String = oneSecondLater.ToString("yyyy-MM-dd HH:mm:ss")
            Return reltime
        Else
            Return hf_class.shiqu_time
        End If
    End Function
    ''' <summary>
    ''' Same as shiqu_time_new, but for the newest sj in bq_file.
    ''' </summary>
    Public Shared Function get_bqifilesj() As String
        Dim shijian As String = ""
        Dim tb As New DataTable
        Dim sql As String
        sql = "select * from bq_file order by sj desc limit 0,1"
        tb = clsDb.mytb(sql)
        If tb.Rows.Count > 0 Then
            Dim i As Integer
            For i = 0 To tb.Rows.Count - 1
                Dim dr As DataRow = tb.Rows(i)
                shijian = dr("sj").ToString
                dr = Nothing
            Next
            Dim time As DateTime = Convert.ToDateTime(shijian)
            Dim oneSecondLater As DateTime = time.AddSeconds(1)
            Dim reltime As String = oneSecondLater.ToString("yyyy-MM-dd HH:mm:ss")
            Return reltime
        Else
            Return hf_class.shiqu_time
        End If
    End Function
    ''' <summary>
    ''' Same as shiqu_time_new, but for the newest gxsj in fl.
    ''' </summary>
    Public Shared Function get_flsj() As String
        Dim shijian As String = ""
        Dim tb As New DataTable
        Dim sql As String
        sql = "select * from fl order by gxsj desc limit 0,1"
        tb = clsDb.mytb(sql)
        If tb.Rows.Count > 0 Then
            Dim i As Integer
            For i = 0 To tb.Rows.Count - 1
                Dim dr As DataRow = tb.Rows(i)
                shijian = dr("gxsj").ToString
                dr = Nothing
            Next
            Dim time As DateTime = Convert.ToDateTime(shijian)
            Dim oneSecondLater As DateTime = time.AddSeconds(1)
            Dim reltime As String = oneSecondLater.ToString("yyyy-MM-dd HH:mm:ss")
            Return reltime
        Else
            Return hf_class.shiqu_time
        End If
    End Function
    ''' <summary>
    ''' A failed delete is logged and not rethrown, so callers cannot tell it failed.
    ''' </summary>
    Public Shared Sub file_del(file As String)
        If System.IO.File.Exists(file) Then
            Try
                System.IO.File.Delete(file)
            Catch ex As Exception
                clsDb.log_sc("删除文件出错")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Reports a port as in use when a TCP connection to localhost on it succeeds. Only a
    ''' SocketException counts as free; a port number outside 0 to 65535 makes TcpClient throw
    ''' ArgumentOutOfRangeException, which is not caught here.
    ''' </summary>
    Public Shared Function IsPortInUse(portNumber As Integer) As Boolean
        Dim isInUse As Boolean = False

        Try
            ' 尝试创建一个 TcpClient 并连接到指定端口
            Using client As New TcpClient("localhost", portNumber)
                isInUse = True ' 如果连接成功，说明端口在使用中
            End Using
        Catch ex As SocketException
            ' 如果连接失败，说明端口未使用
            isInUse = False
        End Try

        Return isInUse
    End Function
    ''' <summary>
    ''' Adds file1 to downfile with cs 0 unless a row for that file1 already exists, so repeated
    ''' calls keep one row per file. Nothing or "" does nothing, and quotes in both values are
    ''' doubled for the SQL literals.
    ''' </summary>
    Public Shared Sub downfile(file1 As String, wym As String)
        If String.IsNullOrEmpty(file1) Then
            Exit Sub
        End If

        Dim aa As Integer
        Dim sql As String = "select * from downfile where file1='" & Replace(file1, "'", "''") & "'"
        Dim sqlReader As System.Data.SQLite.SQLiteDataReader = clsDb.ExecuteReader(sql)

        If sqlReader.Read Then
            aa = 1
        End If

        sqlReader.Close()

        If aa = 0 Then
            sql = "insert into downfile(wym,file1,cs)values('" & Replace(wym, "'", "''") & "','" & Replace(file1, "'", "''") & "',0)"
            clsDb.ExecuteNonQuery(sql)
        End If
    End Sub

    '此函数检查给定的字符串是否符合标准的电子邮件地址模式。
    Public Shared Function IsValidEmail(ByVal email As String) As Boolean
        Dim passParten As String
        passParten = "^[a-zA-Z0-9._%+-]+@[a-zA-Z0-9.-]+\.[a-zA-Z]{2,}$"
        Dim objAlphaPatt As Regex
        objAlphaPatt = New Regex(passParten)
        Return objAlphaPatt.IsMatch(email)
    End Function
    ''' <summary>
    ''' Empties twelve tables one statement at a time, clears GlobalHy, then empties the file folder
    ''' under the working directory. Afterwards the timestamp readers fall back to the current time,
    ''' because their tables are empty.
    ''' </summary>
    Public Shared Sub del()
        Dim sql As String
        sql = "delete from bq"
        clsDb.ExecuteNonQuery(sql)
        sql = "delete from fl"
        clsDb.ExecuteNonQuery(sql)
        sql = "delete from pic"
        clsDb.ExecuteNonQuery(sql)
        sql = "delete from picct"
        clsDb.ExecuteNonQuery(sql)
        sql = "delete from tx"
        clsDb.ExecuteNonQuery(sql)
        sql = "delete from uptp"
        clsDb.ExecuteNonQuery(sql)
        sql = "delete from uptpct"
        clsDb.ExecuteNonQuery(sql)
        sql = "delete from bq_file"
        clsDb.ExecuteNonQuery(sql)
        sql = "delete from sj"
        clsDb.ExecuteNonQuery(sql)
        sql = "delete from downfile"
        clsDb.ExecuteNonQuery(sql)
        sql = "delete from chat"
        clsDb.ExecuteNonQuery(sql)
        sql = "delete from sblist"
        clsDb.ExecuteNonQuery(sql)
        GlobalHy.clear()
        Dim folderPath As String = "file"

        If Directory.Exists(folderPath) Then
            ' 删除文件夹下的所有文件
            Dim files As String() = Directory.GetFiles(folderPath)
            ' Read-only files are made writable first, and each delete error is swallowed, so a
            ' file that cannot be deleted is left behind without stopping the loop.
            For Each fileName As String In files
                Dim attributes As FileAttributes = File.GetAttributes(fileName)
                If (attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                    ' 清除只读属性
                    attributes = attributes And Not FileAttributes.ReadOnly
                    File.SetAttributes(fileName, attributes)
                End If
                Try
                    File.Delete(fileName)
                Catch ex As Exception

                End Try

            Next

            ' 删除文件夹下的所有子文件夹（及其中的文件）
            Dim subdirectories As String() = Directory.GetDirectories(folderPath)
            ' Subfolders are removed recursively without that read-only handling or error
            ' catching, so an exception here reaches the caller.
            For Each subdirectory As String In subdirectories
                Directory.Delete(subdirectory, True) ' 设置为True表示递归删除子文件夹中的所有内容
            Next

        End If
    End Sub
    ''' <summary>
    ''' Compares the first three dot-separated parts as text, so parts such as "01" and "1" differ.
    ''' Fewer than three parts on either side gives False, and the fourth part is never checked.
    ''' </summary>
    Public Shared Function AreFirstThreeOctetsEqual(ip1 As String, ip2 As String) As Boolean
        ' 将IP地址按点分隔成四个部分
        Dim parts1() As String = ip1.Split(".")
        Dim parts2() As String = ip2.Split(".")
        If parts1.Length < 3 Or parts2.Length < 3 Then
            Return False
        End If

        ' 检查前三段是否相同
        For i As Integer = 0 To 2
            If parts1(i) <> parts2(i) Then
                Return False
            End If
        Next

        Return True
    End Function
End Class
