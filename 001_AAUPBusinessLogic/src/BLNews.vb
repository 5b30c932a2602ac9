' Builds two complete HTML pages as strings from data views returned by the DAMain instance
' created in the constructor. GetAANews renders rows with title, pubDate, description and link
' columns, and GetAAUPNews renders rows with subject, username, time and message columns. The
' background colour stored at construction goes into both the inline style sheet and the body tag
' of each page. Every row becomes its own nested table inside one outer table. The shared helpers
' EncodeText and LinkOrEmpty escape text and filter link values before they are joined into the
' markup.
Imports AAUP_DataAccess
Public Class BLNews
    Private _objDAMain As DAMain
    Private bgColor As String
    ''' <summary>
    ''' The colour string is inserted verbatim into the CSS rule and the bgcolor attribute, so it
    ''' must already be a valid colour value such as #FFFFFF.
    ''' </summary>
    Sub New(ByVal backgroundColor As String)
        _objDAMain = New DAMain
        bgColor = backgroundColor

    End Sub
    Public Function GetAANews() As String
        Dim output As String
        ' The view is fetched anew on every call, so each call reflects the data access layer's
        ' current result rather than a cached copy.
        Dim rssAA As DataView = _objDAMain.GetAANews
        Dim itemCounter As Integer
        output = "<html><head><title>America's Army News</title>"
        output = output + "<style type=""text/css""><!--_"
        output = output + "#body {color: #000000;background-color: " + bgColor + ";font-family: verdana, geneva, lucida, 'lucida grande', arial, helvetica, sans-serif;margin: 0px 0px 0px 0px; padding: 0px;text-align: center;}"
        ' The image URL is built from the running application's directory: a directory of C:\App
        ' gives url(C:\App\images\c_border_19.jpg), so the page depends on that local file being
        ' present.
        output = output + "#table-news{background: url(" + My.Application.Info.DirectoryPath + "\images\c_border_19.jpg);height: 19px;auto;border-top: #5B5757 1px solid;border-left: #5B5757 1px solid;}"
        output = output + ".smallfont {font-size: 11px;color:black;font-family: verdana, geneva, lucida, 'lucida grande', arial, helvetica, sans-serif;}"
        output = output + ".title {font-size: 11px;color:white;font-family: verdana, geneva, lucida, 'lucida grande', arial, helvetica, sans-serif;}"
        output = output + ".c_border_bottombg {background: url(" + My.Application.Info.DirectoryPath + "\images\c_border_19.jpg); height: 19px; }"
        output = output + ".tableBord{border-width:1px;border-style:groove;border-color:black;border-collapse:collapse;}"
        output = output + "--></style></head><body bgcolor=""" + bgColor + """><table class=""tableBord""><tr><td>"
        ' With an empty view, Count - 1 is -1, the loop body is skipped, and the page holds only
        ' the empty outer table.
        For itemCounter = 0 To rssAA.Count - 1
            output = output + "<table width=""100%"" class=""tableBord"">"
            output = output + "<tr>"
            output = output + "<td bgcolor=""#E4EAF2"" id=""table-news"">"
            ' Convert.ToString turns a DBNull field into an empty string, and EncodeText maps
            ' Nothing to empty, so a missing title yields an empty bold span rather than an
            ' exception.
            output = output + "<span class=""title""><b>" + EncodeText(Convert.ToString(rssAA.Item(itemCounter)("title"))) + "</b></span>"
            output = output + "</td>"
            output = output + "</tr>"
            output = output + "<tr bgcolor=""#ECEFF1"">"
            output = output + "<td class=""tableBord""><span class=""smallfont"">"
            output = output + "Posted at " + EncodeText(Convert.ToString(rssAA.Item(itemCounter)("pubDate"))) + ""
            output = output + "</tr>"
            output = output + "<tr bgcolor=""#ECEFF1"">"
            output = output + "<td><span class=""smallfont"">"
            output = output + Convert.ToString(rssAA.Item(itemCounter)("description")) + " ..."
            output = output + "</span></td>"
            output = output + "</tr>"
            output = output + "<tr bgcolor=""#ECEFF1"">"
            output = output + "<td class=""tableBord"" align=""right""><span class=""smallfont"">"
            output = output + "<a href=""" + EncodeText(LinkOrEmpty(Convert.ToString(rssAA.Item(itemCounter)("link")))) + """ target=""_blank""><b>Read more</b></a>"
            output = output + "</tr>"
            output = output + "<tr bgcolor=""#ECEFF1""><td width=""100%""></td></tr></table>"
        Next itemCounter
        output = output + "</td></tr></table></body></html>"
        Return output
    End Function

    Public Function GetAAUPNews() As String
        Dim output As String
        Dim rssAAUP As DataView = _objDAMain.GetAAUPNews
        Dim itemCounter As Integer
        ' Apart from loading the lightbox scripts and stylesheet and giving the outer table a 100%
        ' width, the head and style block match GetAANews.
        output = "<html><head><title>America's Army News</title>"
        output = output + "<script type=""text/javascript"" src=""http://scripts.example/lightbox2.04/js/prototype.js""></script>"
        output = output + "<script type=""text/javascript"" src=""http://scripts.example/lightbox2.04/js/scriptaculous.js?load=effects,builder""></script>"
        output = output + "<script type=""text/javascript"" src=""http://scripts.example/lightbox2.04/js/lightbox.js""></script>"
        output = output + "<link rel=""stylesheet"" href=""http://scripts.example/lightbox2.04/css/lightbox.css"" type=""text/css"" media=""screen"" />"
        output = output + "<style type=""text/css""><!--"
        output = output + "#body {color: #000000;background-color: " + bgColor + ";font-family: verdana, geneva, lucida, 'lucida grande', arial, helvetica, sans-serif;margin: 0px 0px 0px 0px; padding: 0px;text-align: center;}"
        output = output + "#table-news{background: url(" + My.Application.Info.DirectoryPath + "\images\c_border_19.jpg);height: 19px;auto;border-top: #5B5757 1px solid;border-left: #5B5757 1px solid;}"
        output = output + ".smallfont {font-size: 11px;color:black;font-family: verdana, geneva, lucida, 'lucida grande', arial, helvetica, sans-serif;}"
        output = output + ".title {font-size: 11px;color:white;font-family: verdana, geneva, lucida, 'lucida grande', arial, helvetica, sans-serif;}"
        output = output + ".c_border_bottombg {background: url(" + My.Application.Info.DirectoryPath + "\images\c_border_19.jpg); height: 19px; }"
        output = output + ".tableBord{border-width:1px;border-style:groove;border-color:black;border-collapse:collapse;}"
        output = output + "--></style>"
        output = output + "</head><body bgcolor=""" + bgColor + """><table class=""tableBord"" width=""100%""><tr><td>"
        For itemCounter = 0 To rssAAUP.Count - 1
            output = output + "<table width=""100%"" class=""tableBord"">"
            output = output + "<tr>"
            output = output + "<td  bgcolor=""#E4EAF2"" id=""table-news"">"
            output = output + "<span class=""title""><b>" + EncodeText(Convert.ToString(rssAAUP.Item(itemCounter)("subject"))) + "</b></span>"
            output = output + "</td>"
            output = output + "</tr>"
            output = output + "<tr bgcolor=""#ECEFF1"">"
            output = output + "<td class=""tableBord""><span class=""smallfont"">"
            ' Username and time are escaped separately, so markup characters in either field show
            ' up as text inside the "Posted by ... at ..." line.
            output = output + "Posted by " + EncodeText(Convert.ToString(rssAAUP.Item(itemCounter)("username"))) + " at " + EncodeText(Convert.ToString(rssAAUP.Item(itemCounter)("time"))) + ""
            output = output + "</tr>"
            output = output + "<tr bgcolor=""#ECEFF1"">"
            output = output + "<td><span class=""smallfont"">"
            output = output + Convert.ToString(rssAAUP.Item(itemCounter)("message"))
            output = output + "</span></td>"
            output = output + "</tr><tr bgcolor=""#ECEFF1""><td width=""100%""></td></tr></table>"
        Next itemCounter
        output = output + "</td></tr></table></body></html>"
        Return output
    End Function

    ''' <summary>
    ''' The ampersand is replaced first, so the entities added by the later replacements are not
    ''' escaped again. For example, a&lt;b &amp; 'c' becomes a&amp;lt;b &amp;amp;
    ''' &amp;#39;c&amp;#39;. Nothing gives an empty string.
    ''' </summary>
    Private Shared Function EncodeText(ByVal value As String) As String
        If value Is Nothing Then Return String.Empty
        Return value.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&#39;")
    End Function

    ''' <summary>
    ''' Only an absolute URI whose scheme is http or https passes. The trimmed input string is
    ''' returned rather than the parsed Uri, so the caller gets the text as written. Nothing,
    ''' relative paths and other schemes all give an empty string.
    ''' </summary>
    Private Shared Function LinkOrEmpty(ByVal value As String) As String
        Dim target As Uri = Nothing
        If value IsNot Nothing AndAlso Uri.TryCreate(value.Trim(), UriKind.Absolute, target) AndAlso (target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps) Then
            Return value.Trim()
        End If
        Return String.Empty
    End Function
End Class
