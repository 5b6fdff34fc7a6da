' Dialog that lists a grid's columns by name, each alongside its current visibility.
Namespace NeuroShell_TaltaLor_OMSBridge
Public Class frmSelectColumns

    Sub New(ByVal datagrid As DataGridView)

        'This call is required by the designer
        InitializeComponent()

        Dim col As DataGridViewColumn
        For Each col In datagrid.Columns
            ' Entries follow the grid's column order, and each column's visibility becomes its
            ' entry's initial state.
            Me.ColumnList.Items.Add(col.Name, col.Visible)
        Next

    End Sub

    Private Sub frmSelectColumns_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    End Sub

End Class
End Namespace
