Imports System.Collections.Specialized
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports Xunit

' Requests the page through the running site, as a browser does (run under ../start).
Public Class PageTests

    ''' <summary>
    ''' Fixed loopback address, so every test needs the site already listening on this port.
    ''' </summary>
    Const Url As String = "http://127.0.0.1:8080/_default.aspx"
    ' the folder above the site, where archives are written
    Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))
    ''' <summary>
    ''' The tests expect the archive name "ziptest" to become this file under Root, and each test
    ''' deletes it afterwards so no run sees a leftover archive.
    ''' </summary>
    Shared ReadOnly Archive As String = Path.Combine(Root, "ziptest.zip")

    ''' <summary>
    ''' Sends both fields as a form post and decodes the reply as UTF-8; zippaths may hold several
    ''' folders separated by CRLF.
    ''' </summary>
    Shared Function Post(zipfile As String, zippaths As String) As String
        Using c As New WebClient
            Return Text.Encoding.UTF8.GetString(c.UploadValues(Url, New NameValueCollection From {{"zipfile", zipfile}, {"zippaths", zippaths}}))
        End Using
    End Function

    <Fact>
    Sub ShowsTheForm()
        Dim page = New WebClient().DownloadString(Url)
        Assert.Contains("name=""zipfile""", page)
        Assert.Contains("name=""zippaths""", page)
        ' A plain GET must show only the form, with no result list.
        Assert.DoesNotContain("zippedfiles", page)
    End Sub

    <Fact>
    Sub ZipsAFolder()
        Dim data = Path.Combine(Root, "ziptest-data")
        Directory.CreateDirectory(Path.Combine(data, "sub"))
        Directory.CreateDirectory(Path.Combine(data, "empty"))
        File.WriteAllText(Path.Combine(data, "a.txt"), "a")
        File.WriteAllText(Path.Combine(data, "sub", "b.txt"), "b")
        Dim more = Path.Combine(Root, "ziptest-more")
        Directory.CreateDirectory(more)
        File.WriteAllText(Path.Combine(more, "c.txt"), "c")
        Try
            Assert.Contains(">Done.<", Post("ziptest", "ziptest-data" + vbCrLf + "ziptest-more"))
            Using z = ZipFile.OpenRead(Archive)
                ' Sorting ordinally makes the check independent of the order in which entries were
                ' added; both folders' contents sit at the archive root, "empty/" shows an empty
                ' folder is kept, and "sub/b.txt" uses a forward slash.
                Assert.Equal({"a.txt", "c.txt", "empty/", "sub/b.txt"}, z.Entries.Select(Function(e) e.FullName).OrderBy(Function(n) n, StringComparer.Ordinal))
            End Using
        Finally
            Directory.Delete(data, True)
            Directory.Delete(more, True)
            File.Delete(Archive)
        End Try
    End Sub

    <Fact>
    Sub RefusesAnArchiveOrFolderOutsideTheFolder()
        ' One level above Root, where "../ziptest" would land if it were accepted.
        Dim outside = Path.Combine(Path.GetDirectoryName(Root), "ziptest.zip")
        Dim data = Path.Combine(Path.GetDirectoryName(Root), "ziptest-outside")
        Directory.CreateDirectory(data)
        File.WriteAllText(Path.Combine(data, "a.txt"), "a")
        Try
            Assert.Contains(">Error Invalid archive name.<", Post("../ziptest", "src"))
            Assert.False(File.Exists(outside))
            ' The folder really exists outside Root, so only the name check can produce this
            ' error, and no archive may be written.
            Assert.Contains(">Error Invalid folder name.<br><", Post("ziptest", "..\ziptest-outside"))
            Assert.False(File.Exists(Archive))
        Finally
            File.Delete(outside)
            Directory.Delete(data, True)
            File.Delete(Archive)
        End Try
    End Sub

    <Fact>
    Sub ReportsAMissingFolder()
        Try
            ' The error must name the missing folder.
            Assert.Matches(">Error .*ziptest-missing", Post("ziptest", "ziptest-missing"))
        Finally
            File.Delete(Archive)
        End Try
    End Sub

End Class
