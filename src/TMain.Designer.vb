<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TMain
    Inherits TORTERIO.PlugInLib.AbstractPlugInUC

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.elHostMain = New System.Windows.Forms.Integration.ElementHost()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.panTop = New System.Windows.Forms.Panel()
        Me.SuspendLayout()
        '
        'elHostMain
        '
        Me.elHostMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.elHostMain.Location = New System.Drawing.Point(3, 75)
        Me.elHostMain.Name = "elHostMain"
        Me.elHostMain.Size = New System.Drawing.Size(1038, 413)
        Me.elHostMain.TabIndex = 4
        Me.elHostMain.Child = Nothing
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = TORTERIO.TORTERIO_Theming.Theming.CurrentTheme.AccentColor
        Me.Panel1.Location = New System.Drawing.Point(3, 66)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1038, 3)
        Me.Panel1.TabIndex = 3
        '
        'panTop
        '
        Me.panTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.panTop.Location = New System.Drawing.Point(0, 0)
        Me.panTop.Name = "panTop"
        Me.panTop.Size = New System.Drawing.Size(1045, 60)
        Me.panTop.TabIndex = 2
        '
        'TMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.elHostMain)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.panTop)
        Me.Name = "TMain"
        Me.Size = New System.Drawing.Size(1045, 491)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents elHostMain As System.Windows.Forms.Integration.ElementHost
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents panTop As System.Windows.Forms.Panel

End Class
