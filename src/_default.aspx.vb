Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip

Public Class _default
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Request.Form("zipfile") > "" Then
            ZipIt()
        Else
            ShowIt()
        End If

    End Sub

    Sub ShowIt()

        theform.Visible = True

    End Sub

    Sub ZipIt()

        Dim i As Integer
        Dim errtext As New System.Text.StringBuilder("")
        Dim dirs As String()

        ' from where
        Dim f As String = Server.MapPath("~").Trim

        f = Left(f, InStrRev(f, Path.DirectorySeparatorChar, Len(f) - 1))

        ' to where
        Dim tf As String
        Try
            tf = Path.GetFullPath(f + Request.Form("zipfile").Trim + ".zip")
        Catch ex As Exception
            tf = ""
        End Try

        If Not tf.StartsWith(Path.GetFullPath(f), StringComparison.OrdinalIgnoreCase) Then
            zippedfiles.InnerHtml = "Error Invalid archive name."
            theresult.Visible = True
            Exit Sub
        End If
        ' what
        dirs = Split(Request.Form("zippaths").Trim, vbCrLf)

        Dim z As New FastZip
        z.CreateEmptyDirectories = True

        ' delete existing file to make a new one
        If File.Exists(tf) Then File.Delete(tf)

        For i = 0 To dirs.Length - 1

            dirs(i) = dirs(i).Trim

            ' if it doesn't start with . or \ stick a \ at the beginning
            If Not (Left(dirs(i), 1) = "." Or Left(dirs(i), 1) = "\") Then
                dirs(i) = "\" + dirs(i)
            End If

            ' if it doesn't end with \ stick a \ at the end
            If Not Right(dirs(i), 1) = "\" Then
                dirs(i) = dirs(i) + "\"
            End If

            Try
                If Not Path.GetFullPath(f + dirs(i)).StartsWith(Path.GetFullPath(f), StringComparison.OrdinalIgnoreCase) Then Throw New Exception("Invalid folder name.")
                ' zip the folder, then add its entries to the archive
                Using ms As New MemoryStream
                    z.CreateZip(ms, f + dirs(i), True, "", "", True)
                    Using part As New Compression.ZipArchive(ms), all As New Compression.ZipArchive(File.Open(tf, FileMode.OpenOrCreate), Compression.ZipArchiveMode.Update)
                        For Each e As Compression.ZipArchiveEntry In part.Entries
                            Dim n As Compression.ZipArchiveEntry = all.CreateEntry(e.FullName)
                            n.LastWriteTime = e.LastWriteTime
                            Using s As Stream = e.Open(), t As Stream = n.Open()
                                s.CopyTo(t)
                            End Using
                        Next
                    End Using
                End Using
                If errtext.Length = 0 Then zippedfiles.InnerHtml = "Done."
            Catch ex As Exception
                errtext.Append("Error " + Err.Description + "<br>")
                zippedfiles.InnerHtml = errtext.ToString
            End Try

        Next

        theresult.visible = True

    End Sub

End Class
