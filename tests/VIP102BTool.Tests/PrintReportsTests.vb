Imports System.Drawing
Imports System.Drawing.Printing
Imports VoipDeviceInfo.DeviceEnums
Imports Xunit

''' <summary>
''' File > Print Reports: a report page as the preview draws it, on a page of 96 pixels an inch.
''' </summary>
<Collection("Program globals")>
Public Class PrintReportsTests
    Inherits ToolData

    ''' <summary>Runs the first page of a print job as the print controller does.</summary>
    Private Class Report
        Inherits clsVIPReport

        Public Sub DrawFirstPage(e As PrintPageEventArgs)
            OnBeginPrint(New PrintEventArgs)
            OnPrintPage(e)
        End Sub
    End Class

    <Fact>
    Public Sub HardwareReportDrawsTheDeviceNamesUnderThePageHeader()
        ToolData.AddSamples(DeviceTypes.DevPage, 2)
        Using Doc As New Report With {.PrintController = New PreviewPrintController},
              Page As New Bitmap(816, 1056), g As Graphics = Graphics.FromImage(Page)
            g.Clear(Color.White)
            Assert.True(Doc.AddReportType(clsVIPReport.ReportTypes.Hardware))
            Doc.DrawFirstPage(New PrintPageEventArgs(g, New Rectangle(50, 50, 750, 1000), New Rectangle(0, 0, 850, 1100), New PageSettings))

            ' Text lines between 1 and 3 in down: dark in the Device Name column (0.5 to 2.25 in)
            ' but not at 7.7 in, where only the table's row lines reach.
            Dim TextLines As Integer = 0
            For y As Integer = 96 To 288
                If Page.GetPixel(740, y).R > 128 AndAlso Enumerable.Range(48, 168).Any(Function(x) Page.GetPixel(x, y).R < 128) Then TextLines += 1
            Next
            Assert.True(TextLines > 0)
        End Using
    End Sub

    <Fact>
    Public Sub NoPageFollowsTheLastReportThatHasData()
        ToolData.AddSamples(DeviceTypes.DevPage, 2)
        Using Doc As New Report With {.PrintController = New PreviewPrintController},
              Page As New Bitmap(816, 1056), g As Graphics = Graphics.FromImage(Page)
            Assert.True(Doc.AddReportType(clsVIPReport.ReportTypes.Hardware))
            ' The new database has no audio groups, so this report has nothing to print.
            Assert.True(Doc.AddReportType(clsVIPReport.ReportTypes.AudioGroupNames))
            Dim e As New PrintPageEventArgs(g, New Rectangle(50, 50, 750, 1000), New Rectangle(0, 0, 850, 1100), New PageSettings)
            Doc.DrawFirstPage(e)
            Assert.False(e.HasMorePages)
        End Using
    End Sub

End Class
