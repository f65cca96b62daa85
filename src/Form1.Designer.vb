<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Iva_Text = New System.Windows.Forms.TextBox
        Me.DGVMod1 = New WindowsApplication1.DGVMod
        CType(Me.DGVMod1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Iva_Text
        '
        Me.Iva_Text.Location = New System.Drawing.Point(12, 12)
        Me.Iva_Text.Name = "Iva_Text"
        Me.Iva_Text.Size = New System.Drawing.Size(60, 20)
        Me.Iva_Text.TabIndex = 0
        '
        'DGVMod1
        '
        Me.DGVMod1.AllowUserToAddRows = False
        For Each nome As String In New String() {"DATA", "ID_FOR", "FORNITORE", "ID_AR", "ARTICOLO", "COLLI", "PESO", "PREZZO", "SUBTOTALE", "ID_CLI", "CLIENTE", "ID_VEN", "ALIQUOTA"}
            Me.DGVMod1.Columns.Add(nome, nome)
        Next
        Me.DGVMod1.Location = New System.Drawing.Point(12, 38)
        Me.DGVMod1.Name = "DGVMod1"
        Me.DGVMod1.Size = New System.Drawing.Size(960, 400)
        Me.DGVMod1.TabIndex = 1
        '
        'Form1
        '
        Me.ClientSize = New System.Drawing.Size(984, 450)
        Me.Controls.Add(Me.DGVMod1)
        Me.Controls.Add(Me.Iva_Text)
        Me.Name = "Form1"
        Me.Text = "Squarcio"
        CType(Me.DGVMod1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Iva_Text As System.Windows.Forms.TextBox
    Friend WithEvents DGVMod1 As WindowsApplication1.DGVMod

End Class
