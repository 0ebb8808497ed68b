' Plays the host's part: opens one document on the stand-in Application in stubs/ and shows the
' docker in a window, as the host does with New DockerPP(application).
' Arguments: width and height in pixels, resolution, ruler unit code (1 in, 3 mm, 4 cm, 5 px).
Module Program
    <System.STAThread>
    Sub Main(ByVal args As String())
        Dim values As Integer() = {3000, 2000, 300, 1}
        For i As Integer = 0 To Math.Min(args.Length, values.Length) - 1
            values(i) = CInt(args(i))
        Next

        Dim application As New Corel.Interop.PhotoPaintCore.Application With {.LanguagePath = "Languages\EN"}
        application.OpenDocument("Untitled-1", values(0), values(1), values(2), CType(values(3), Corel.Interop.PhotoPaintCore.cdrUnit))

        Dim window As New System.Windows.Window With {
            .Title = "Prep and Stretch",
            .SizeToContent = System.Windows.SizeToContent.WidthAndHeight,
            .Content = New PrepAndStretch.DockerPP(application)
        }
        Dim host As New System.Windows.Application()
        host.Run(window)
    End Sub
End Module
