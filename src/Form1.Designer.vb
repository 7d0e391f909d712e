<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.cmdTest = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.edConn = New System.Windows.Forms.TextBox()
        Me.edLog = New System.Windows.Forms.TextBox()
        Me.cmdTest1 = New System.Windows.Forms.Button()
        Me.edQuery = New System.Windows.Forms.TextBox()
        Me.cmdOpenLog = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'cmdTest
        '
        Me.cmdTest.Location = New System.Drawing.Point(15, 103)
        Me.cmdTest.Name = "cmdTest"
        Me.cmdTest.Size = New System.Drawing.Size(295, 23)
        Me.cmdTest.TabIndex = 0
        Me.cmdTest.Text = "Test connessione / disconnessione ripetuto 10 volte"
        Me.cmdTest.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(460, 65)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = resources.GetString("Label1.Text")
        '
        'edConn
        '
        Me.edConn.Location = New System.Drawing.Point(12, 77)
        Me.edConn.Name = "edConn"
        Me.edConn.Size = New System.Drawing.Size(558, 20)
        Me.edConn.TabIndex = 2
        Me.edConn.Text = "Server=server;Database=PROVA;UID=sa;pwd=;LANGUAGE=us_english;APP=Business;Connect" & _
            " Timeout=30;"
        '
        'edLog
        '
        Me.edLog.Location = New System.Drawing.Point(15, 173)
        Me.edLog.Multiline = True
        Me.edLog.Name = "edLog"
        Me.edLog.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.edLog.Size = New System.Drawing.Size(555, 190)
        Me.edLog.TabIndex = 3
        '
        'cmdTest1
        '
        Me.cmdTest1.Location = New System.Drawing.Point(15, 132)
        Me.cmdTest1.Name = "cmdTest1"
        Me.cmdTest1.Size = New System.Drawing.Size(295, 23)
        Me.cmdTest1.TabIndex = 4
        Me.cmdTest1.Text = "Test connessione/query/disconnessione ripetuto 10 volte"
        Me.cmdTest1.UseVisualStyleBackColor = True
        '
        'edQuery
        '
        Me.edQuery.Location = New System.Drawing.Point(316, 135)
        Me.edQuery.Name = "edQuery"
        Me.edQuery.Size = New System.Drawing.Size(254, 20)
        Me.edQuery.TabIndex = 5
        Me.edQuery.Text = "SELECT top 1 * FROM testmag"
        '
        'cmdOpenLog
        '
        Me.cmdOpenLog.Location = New System.Drawing.Point(440, 369)
        Me.cmdOpenLog.Name = "cmdOpenLog"
        Me.cmdOpenLog.Size = New System.Drawing.Size(130, 23)
        Me.cmdOpenLog.TabIndex = 6
        Me.cmdOpenLog.Text = "Apri cartella file di log"
        Me.cmdOpenLog.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(578, 394)
        Me.Controls.Add(Me.cmdOpenLog)
        Me.Controls.Add(Me.edQuery)
        Me.Controls.Add(Me.cmdTest1)
        Me.Controls.Add(Me.edLog)
        Me.Controls.Add(Me.edConn)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdTest)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.Text = "TestConnessioniNet"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdTest As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents edConn As System.Windows.Forms.TextBox
    Friend WithEvents edLog As System.Windows.Forms.TextBox
    Friend WithEvents cmdTest1 As System.Windows.Forms.Button
    Friend WithEvents edQuery As System.Windows.Forms.TextBox
    Friend WithEvents cmdOpenLog As System.Windows.Forms.Button

End Class
