Namespace NeuroShell_TaltaLor_OMSBridge
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectColumns
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSelectColumns))
        Me.ColumnList = New System.Windows.Forms.CheckedListBox
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.BtnOk = New System.Windows.Forms.Button
        Me.AxOrders = New AxNSTOrdersAPI.AxNSTOrders
        CType(Me.AxOrders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lstColumns
        '
        Me.ColumnList.CheckOnClick = True
        Me.ColumnList.Dock = System.Windows.Forms.DockStyle.Top
        Me.ColumnList.FormattingEnabled = True
        Me.ColumnList.Location = New System.Drawing.Point(0, 0)
        Me.ColumnList.Name = "lstColumns"
        Me.ColumnList.Size = New System.Drawing.Size(199, 319)
        Me.ColumnList.Sorted = True
        Me.ColumnList.TabIndex = 0
        Me.ColumnList.ThreeDCheckBoxes = True
        '
        'btnCancel
        '
        Me.BtnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Location = New System.Drawing.Point(113, 327)
        Me.BtnCancel.Name = "btnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(75, 25)
        Me.BtnCancel.TabIndex = 1
        Me.BtnCancel.Text = "&Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.BtnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.BtnOk.Location = New System.Drawing.Point(32, 327)
        Me.BtnOk.Name = "btnOK"
        Me.BtnOk.Size = New System.Drawing.Size(75, 25)
        Me.BtnOk.TabIndex = 2
        Me.BtnOk.Text = "&OK"
        Me.BtnOk.UseVisualStyleBackColor = True
        '
        'AxNSTOrders1
        '
        Me.AxOrders.Enabled = True
        Me.AxOrders.Location = New System.Drawing.Point(273, 318)
        Me.AxOrders.Name = "AxNSTOrders1"
        Me.AxOrders.OcxState = CType(resources.GetObject("AxNSTOrders1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxOrders.Size = New System.Drawing.Size(55, 28)
        Me.AxOrders.TabIndex = 3
        '
        'frmSelectColumns
        '
        Me.AcceptButton = Me.BtnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(199, 355)
        Me.Controls.Add(Me.AxOrders)
        Me.Controls.Add(Me.BtnOk)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.ColumnList)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSelectColumns"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Columns"
        CType(Me.AxOrders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ColumnList As System.Windows.Forms.CheckedListBox
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents BtnOk As System.Windows.Forms.Button
    Friend WithEvents AxOrders As AxNSTOrdersAPI.AxNSTOrders
End Class
End Namespace
