Imports System.Collections.Generic
Imports System.Drawing
Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms
Imports StepListControl
Imports Xunit

' Needs an X display (DISPLAY set, e.g. Xvfb).
Public Class StepListTests
    Private Shared ReadOnly Steps As New List(Of String) From {"Specify", "Distribute", "Program"}

    ' A click on the bar reaches the control's own Click handler.
    Private Shared Sub ClickBar(bar As StepList)
        ' OnClick is protected on Control, so reflection is the only way to raise it on the bar's
        ' first child control. DoEvents then runs the queued window messages, so the popup is
        ' shown before the test searches for it.
        GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).
            Invoke(bar.Controls(0), New Object() {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub SetupControlShowsTheStepAndAClickOpensThePopupBelow()
        Using Owner As New Form With {.Location = New Point(50, 50), .StartPosition = FormStartPosition.Manual}
            Dim Bar As New StepList With {.Width = 300}
            Owner.Controls.Add(Bar)
            Owner.Show()
            ' SecondStr makes the second entry active. CurrentItem is zero-based, so it reads 1
            ' ("Distribute"). The assertion after it checks that the control keeps its own copy of
            ' the list and not the shared Steps object.
            Bar.SetupControl(Steps, StepList.LoadToEnum.SecondStr)
            Assert.Equal(1, Bar.CurrentItem)
            Assert.NotSame(Steps, Bar.ItemStrings)

            ClickBar(Bar)
            Dim Popup As Form = Application.OpenForms.Cast(Of Form).Single(Function(f) f.GetType().Name = "frmListItems")
            Assert.True(Popup.Visible)
            ' The popup's top edge sits one pixel below the bar's bottom edge in screen
            ' coordinates. For example, a bar at screen Y 80 that is 25 high puts the popup at
            ' 106.
            Assert.Equal(Bar.PointToScreen(Point.Empty).Y + Bar.Height + 1, Popup.Top)
            Assert.Equal(6, Popup.Controls(0).Controls.Count)   ' number and text label per step
            Popup.Hide()
        End Using
    End Sub

    <Fact>
    Public Sub ActiveItemOutsideTheListLeavesNoCurrentStep()
        Using Owner As New Form
            Dim Bar As New StepList
            Owner.Controls.Add(Bar)
            Owner.Show()
            ' With three steps the valid indices are 0 to 2, so an active item of 3 is out of
            ' range and leaves CurrentItem at -1.
            Bar.SetupControl(Steps, 3)
            Assert.Equal(-1, Bar.CurrentItem)
        End Using
    End Sub
End Class
