<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.DGGL = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.DGGL, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DGGL
        '
        Me.DGGL.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.DGGL.AllowFiltering = True
        Me.DGGL.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGGL.AutoClipboard = True
        Me.DGGL.AutoResize = True
        Me.DGGL.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.DGGL.ColumnInfo = "4,1,0,0,0,95,Columns:"
        Me.DGGL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DGGL.ForeColor = System.Drawing.Color.FromArgb(CType(CType(37, Byte), Integer), CType(CType(63, Byte), Integer), CType(CType(140, Byte), Integer))
        Me.DGGL.Location = New System.Drawing.Point(12, 12)
        Me.DGGL.Name = "DGGL"
        Me.DGGL.Rows.Count = 4
        Me.DGGL.Rows.DefaultSize = 19
        Me.DGGL.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.DGGL.Size = New System.Drawing.Size(742, 572)
        Me.DGGL.StyleInfo = resources.GetString("DGGL.StyleInfo")
        Me.DGGL.TabIndex = 32
        Me.DGGL.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(766, 596)
        Me.Controls.Add(Me.DGGL)
        Me.Name = "Form1"
        Me.Text = "Form1"
        CType(Me.DGGL, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DGGL As C1.Win.C1FlexGrid.C1FlexGrid
End Class
