' The menu part (003), loaded into the CAD host stand-in twice, adds its menu and toolbar once.
Public Class MenuTests
    <Fact>
    Public Sub LoadingTwiceAddsTheMenuAndTheToolbarOnce()
        LoadTwice(GetType(Global.DWG2PDF.DWG2PDF.CheckVersionFunc).Assembly.Location)
    End Sub
End Class
