''' <summary>
''' The selection's commands on a VB file, in the preview scope: the selection prints the selected
''' lines, the selected lines print the class that holds the caret.
''' </summary>
Public Class SelectionTests
    Private Shared ReadOnly Invoice As String() = {
        "Public Class Invoice",
        "    Public Total As Decimal",
        "    Public Sub AddLine(ByVal amount As Decimal)",
        "        Total += amount",
        "    End Sub",
        "End Class",
        "Public Module Rounding",
        "    Public Const Places As Integer = 2",
        "End Module"}

    Private Shared Function Printed(ByVal command As String) As List(Of String)
        Using session As New AddInSession(("Billing/Billing.vbproj", {"<Project Sdk=""Microsoft.NET.Sdk""></Project>"}), ("Billing/Invoice.vb", Invoice))
            session.Open("Billing/Invoice.vb", 3).Text.Selection.SelectLines(3, 5)
            Assert.True(session.Run("s1926743221s1348462694" & command))
            Return AddInSession.Lines()
        End Using
    End Function

    <Fact>
    Public Sub SelectionPrintsTheSelectedLinesNumbered()
        Dim lines = Printed("s1348463058")
        For i = 3 To 5
            ' Numbered from the selection's first line.
            Assert.Single(lines, Function(l) l.StartsWith(CStr(i - 2)) AndAlso l.Contains(Invoice(i - 1)))
        Next
        Assert.DoesNotContain(lines, Function(l) l.Contains(Invoice(0)) OrElse l.Contains(Invoice(5)))
    End Sub

    <Fact>
    Public Sub SelectedLinesPrintTheClassAtTheCaret()
        Dim lines = Printed("s8850820")
        For i = 1 To 6
            Assert.Single(lines, Function(l) l.Contains(CStr(i)) AndAlso l.Contains(Invoice(i - 1)))
        Next
        Assert.DoesNotContain(lines, Function(l) l.Contains(Invoice(6)))
    End Sub
End Class
