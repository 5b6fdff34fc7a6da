Imports System.Windows.Forms
Imports NeuroShell_TaltaLor_OMSBridge

''' <summary>
''' Opens the column chooser on a grid, and after OK shows each column whose item is checked.
''' </summary>
Module ColumnChooserExample
    Sub Main()
        Dim grid As New DataGridView()
        grid.Columns.Add("Symbol", "Symbol")
        grid.Columns.Add("Price", "Price")
        grid.Columns.Add("Volume", "Volume")
        grid.Columns.Add("Market", "Market")
        grid.Columns("Market").Visible = False

        Using dialog As New frmSelectColumns(grid)
            If dialog.ShowDialog() = DialogResult.OK Then
                ' The list is sorted, so its items are matched to the grid's columns by name.
                Dim list As CheckedListBox = CType(dialog.Controls("lstColumns"), CheckedListBox)
                For i As Integer = 0 To list.Items.Count - 1
                    grid.Columns(CStr(list.Items(i))).Visible = list.GetItemChecked(i)
                Next
            End If
        End Using

        For Each column As DataGridViewColumn In grid.Columns
            Console.WriteLine("{0}: {1}", column.Name, If(column.Visible, "shown", "hidden"))
        Next
    End Sub
End Module
