Imports System.Windows.Forms
Imports NeuroShell_TaltaLor_OMSBridge

Public Class ColumnChooserTests

    ''' <summary>
    ''' BeginInvoke from Shown queues the click until ShowDialog's message loop is running. A direct
    ''' click there would act before the dialog is fully shown.
    ''' </summary>
    Private Shared Function Answer(ByVal grid As DataGridView, ByVal pressOk As Boolean) As DialogResult
        Using dialog As New frmSelectColumns(grid)
            ' PerformClick goes through the form's AcceptButton or CancelButton, so the result is
            ' whatever DialogResult those buttons set.
            AddHandler dialog.Shown, Sub() dialog.BeginInvoke(Sub() CType(If(pressOk, dialog.AcceptButton, dialog.CancelButton), Button).PerformClick())
            Return dialog.ShowDialog()
        End Using
    End Function

    <Fact>
    Public Sub ListsTheGridsColumnsSortedWithTheirVisibilityAndAnswersOkOrCancel()
        Dim grid As New DataGridView()
        For Each name As String In {"Volume", "Symbol", "Market", "Price"}
            grid.Columns.Add(name, name)
        Next
        ' A hidden column must appear as an unchecked item.
        grid.Columns("Market").Visible = False

        Using dialog As New frmSelectColumns(grid)
            Dim list As CheckedListBox = CType(dialog.Controls("lstColumns"), CheckedListBox)
            ' The items come out sorted by name, not in the grid's column order.
            Assert.Equal({"Market", "Price", "Symbol", "Volume"}, list.Items.Cast(Of String)())
            Assert.Equal({False, True, True, True}, Enumerable.Range(0, 4).Select(Function(i) list.GetItemChecked(i)))
        End Using

        Assert.Equal(DialogResult.OK, Answer(grid, True))
        Assert.Equal(DialogResult.Cancel, Answer(grid, False))
    End Sub
End Class
