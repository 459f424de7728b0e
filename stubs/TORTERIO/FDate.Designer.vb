' Stand-in for the host program's date-range dialog (TORTERIO.PlugInLib.FDate): its designer part.
Namespace PlugInLib
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class FDate
        Inherits System.Windows.Forms.Form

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

        Private components As System.ComponentModel.IContainer

        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            Me.lblVon = New System.Windows.Forms.Label()
            Me.datVon = New System.Windows.Forms.DateTimePicker()
            Me.lblTo = New System.Windows.Forms.Label()
            Me.datTo = New System.Windows.Forms.DateTimePicker()
            Me.chkEnable = New System.Windows.Forms.CheckBox()
            Me.btnOK = New System.Windows.Forms.Button()
            Me.btnCancel = New System.Windows.Forms.Button()
            Me.SuspendLayout()
            '
            'lblVon
            '
            Me.lblVon.AutoSize = True
            Me.lblVon.Location = New System.Drawing.Point(12, 15)
            Me.lblVon.Name = "lblVon"
            Me.lblVon.Text = "Von:"
            '
            'datVon
            '
            Me.datVon.Location = New System.Drawing.Point(60, 12)
            Me.datVon.Name = "datVon"
            Me.datVon.Size = New System.Drawing.Size(200, 20)
            Me.datVon.TabIndex = 0
            '
            'lblTo
            '
            Me.lblTo.AutoSize = True
            Me.lblTo.Location = New System.Drawing.Point(12, 41)
            Me.lblTo.Name = "lblTo"
            Me.lblTo.Text = "Bis:"
            '
            'datTo
            '
            Me.datTo.Location = New System.Drawing.Point(60, 38)
            Me.datTo.Name = "datTo"
            Me.datTo.Size = New System.Drawing.Size(200, 20)
            Me.datTo.TabIndex = 1
            '
            'chkEnable
            '
            Me.chkEnable.AutoSize = True
            Me.chkEnable.Location = New System.Drawing.Point(60, 64)
            Me.chkEnable.Name = "chkEnable"
            Me.chkEnable.TabIndex = 2
            Me.chkEnable.Text = "Nach Datum filtern"
            Me.chkEnable.Visible = False
            '
            'btnOK
            '
            Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.btnOK.Location = New System.Drawing.Point(104, 92)
            Me.btnOK.Name = "btnOK"
            Me.btnOK.Size = New System.Drawing.Size(75, 23)
            Me.btnOK.TabIndex = 3
            Me.btnOK.Text = "OK"
            '
            'btnCancel
            '
            Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancel.Location = New System.Drawing.Point(185, 92)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.Size = New System.Drawing.Size(75, 23)
            Me.btnCancel.TabIndex = 4
            Me.btnCancel.Text = "Abbrechen"
            '
            'FDate
            '
            Me.AcceptButton = Me.btnOK
            Me.CancelButton = Me.btnCancel
            Me.ClientSize = New System.Drawing.Size(274, 127)
            Me.Controls.Add(Me.lblVon)
            Me.Controls.Add(Me.datVon)
            Me.Controls.Add(Me.lblTo)
            Me.Controls.Add(Me.datTo)
            Me.Controls.Add(Me.chkEnable)
            Me.Controls.Add(Me.btnOK)
            Me.Controls.Add(Me.btnCancel)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "FDate"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Zeitraum"
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        Friend WithEvents lblVon As System.Windows.Forms.Label
        Public WithEvents datVon As System.Windows.Forms.DateTimePicker
        Friend WithEvents lblTo As System.Windows.Forms.Label
        Public WithEvents datTo As System.Windows.Forms.DateTimePicker
        Public WithEvents chkEnable As System.Windows.Forms.CheckBox
        Friend WithEvents btnOK As System.Windows.Forms.Button
        Friend WithEvents btnCancel As System.Windows.Forms.Button
    End Class
End Namespace
