<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSearchOptions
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSearchOptions))
        Me.btnStoreFields = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.txtNew = New System.Windows.Forms.TextBox()
        Me.ListOptions = New System.Windows.Forms.ListBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.lblSearchFieldTypes = New System.Windows.Forms.Label()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tabColumns = New System.Windows.Forms.TabPage()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tabFetchXML = New System.Windows.Forms.TabPage()
        Me.txtFetchXML = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtFieldToUpdate = New System.Windows.Forms.TextBox()
        Me.txtHeadings = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtFields = New System.Windows.Forms.TextBox()
        Me.TabControl1.SuspendLayout()
        Me.tabColumns.SuspendLayout()
        Me.tabFetchXML.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnStoreFields
        '
        Me.btnStoreFields.Enabled = False
        Me.btnStoreFields.Location = New System.Drawing.Point(404, 238)
        Me.btnStoreFields.Name = "btnStoreFields"
        Me.btnStoreFields.Size = New System.Drawing.Size(88, 27)
        Me.btnStoreFields.TabIndex = 8
        Me.btnStoreFields.Text = "Save Columns"
        Me.btnStoreFields.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(404, 269)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(88, 27)
        Me.btnCancel.TabIndex = 10
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnRemove
        '
        Me.btnRemove.Location = New System.Drawing.Point(88, 269)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(77, 27)
        Me.btnRemove.TabIndex = 4
        Me.btnRemove.Text = "Remove"
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(12, 269)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(70, 27)
        Me.btnAdd.TabIndex = 3
        Me.btnAdd.Text = "Add"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'txtNew
        '
        Me.txtNew.Location = New System.Drawing.Point(12, 31)
        Me.txtNew.Name = "txtNew"
        Me.txtNew.Size = New System.Drawing.Size(153, 20)
        Me.txtNew.TabIndex = 1
        '
        'ListOptions
        '
        Me.ListOptions.FormattingEnabled = True
        Me.ListOptions.Items.AddRange(New Object() {"Account", "Contact", "Incident", "Lead"})
        Me.ListOptions.Location = New System.Drawing.Point(12, 57)
        Me.ListOptions.Name = "ListOptions"
        Me.ListOptions.Size = New System.Drawing.Size(153, 199)
        Me.ListOptions.TabIndex = 2
        Me.ListOptions.TabStop = False
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(275, 269)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(88, 27)
        Me.btnOK.TabIndex = 9
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'lblSearchFieldTypes
        '
        Me.lblSearchFieldTypes.AutoSize = True
        Me.lblSearchFieldTypes.Location = New System.Drawing.Point(12, 11)
        Me.lblSearchFieldTypes.Name = "lblSearchFieldTypes"
        Me.lblSearchFieldTypes.Size = New System.Drawing.Size(273, 13)
        Me.lblSearchFieldTypes.TabIndex = 14
        Me.lblSearchFieldTypes.Text = "Allow Search To Select From The Following Field Types:"
        '
        'btnReset
        '
        Me.btnReset.Location = New System.Drawing.Point(181, 269)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(88, 27)
        Me.btnReset.TabIndex = 30
        Me.btnReset.Text = "Reset"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tabColumns)
        Me.TabControl1.Controls.Add(Me.tabFetchXML)
        Me.TabControl1.Location = New System.Drawing.Point(171, 31)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(325, 126)
        Me.TabControl1.TabIndex = 31
        '
        'tabColumns
        '
        Me.tabColumns.Controls.Add(Me.Label5)
        Me.tabColumns.Controls.Add(Me.txtSearch)
        Me.tabColumns.Controls.Add(Me.Label4)
        Me.tabColumns.Location = New System.Drawing.Point(4, 22)
        Me.tabColumns.Name = "tabColumns"
        Me.tabColumns.Padding = New System.Windows.Forms.Padding(3)
        Me.tabColumns.Size = New System.Drawing.Size(317, 100)
        Me.tabColumns.TabIndex = 0
        Me.tabColumns.Text = "Columns"
        Me.tabColumns.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 15)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(238, 13)
        Me.Label4.TabIndex = 36
        Me.Label4.Text = "Search Request Information (Comma Separated):"
        '
        'tabFetchXML
        '
        Me.tabFetchXML.Controls.Add(Me.txtFetchXML)
        Me.tabFetchXML.Location = New System.Drawing.Point(4, 22)
        Me.tabFetchXML.Name = "tabFetchXML"
        Me.tabFetchXML.Padding = New System.Windows.Forms.Padding(3)
        Me.tabFetchXML.Size = New System.Drawing.Size(317, 100)
        Me.tabFetchXML.TabIndex = 1
        Me.tabFetchXML.Text = "FetchXML"
        Me.tabFetchXML.UseVisualStyleBackColor = True
        '
        'txtFetchXML
        '
        Me.txtFetchXML.Enabled = False
        Me.txtFetchXML.Location = New System.Drawing.Point(6, 6)
        Me.txtFetchXML.Multiline = True
        Me.txtFetchXML.Name = "txtFetchXML"
        Me.txtFetchXML.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtFetchXML.Size = New System.Drawing.Size(308, 92)
        Me.txtFetchXML.TabIndex = 31
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(178, 214)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(86, 13)
        Me.Label6.TabIndex = 35
        Me.Label6.Text = "Field To Update:"
        Me.Label6.Visible = False
        '
        'txtFieldToUpdate
        '
        Me.txtFieldToUpdate.Enabled = False
        Me.txtFieldToUpdate.Location = New System.Drawing.Point(282, 211)
        Me.txtFieldToUpdate.Name = "txtFieldToUpdate"
        Me.txtFieldToUpdate.Size = New System.Drawing.Size(210, 20)
        Me.txtFieldToUpdate.TabIndex = 34
        Me.txtFieldToUpdate.Visible = False
        '
        'txtHeadings
        '
        Me.txtHeadings.Enabled = False
        Me.txtHeadings.Location = New System.Drawing.Point(282, 185)
        Me.txtHeadings.Name = "txtHeadings"
        Me.txtHeadings.Size = New System.Drawing.Size(210, 20)
        Me.txtHeadings.TabIndex = 36
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(178, 188)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(93, 13)
        Me.Label2.TabIndex = 37
        Me.Label2.Text = "Column Headings:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 38)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(74, 13)
        Me.Label5.TabIndex = 39
        Me.Label5.Text = "Search Fields:"
        '
        'txtSearch
        '
        Me.txtSearch.Enabled = False
        Me.txtSearch.Location = New System.Drawing.Point(100, 35)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(201, 20)
        Me.txtSearch.TabIndex = 38
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(178, 162)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(75, 13)
        Me.Label1.TabIndex = 39
        Me.Label1.Text = "Column Fields:"
        '
        'txtFields
        '
        Me.txtFields.Enabled = False
        Me.txtFields.Location = New System.Drawing.Point(282, 159)
        Me.txtFields.Name = "txtFields"
        Me.txtFields.Size = New System.Drawing.Size(210, 20)
        Me.txtFields.TabIndex = 38
        '
        'frmSearchOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(508, 308)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtFields)
        Me.Controls.Add(Me.txtHeadings)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtFieldToUpdate)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.btnStoreFields)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnRemove)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.txtNew)
        Me.Controls.Add(Me.ListOptions)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblSearchFieldTypes)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSearchOptions"
        Me.Text = "Search Options"
        Me.TabControl1.ResumeLayout(False)
        Me.tabColumns.ResumeLayout(False)
        Me.tabColumns.PerformLayout()
        Me.tabFetchXML.ResumeLayout(False)
        Me.tabFetchXML.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnStoreFields As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents txtNew As System.Windows.Forms.TextBox
    Friend WithEvents ListOptions As System.Windows.Forms.ListBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lblSearchFieldTypes As System.Windows.Forms.Label
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabColumns As System.Windows.Forms.TabPage
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tabFetchXML As System.Windows.Forms.TabPage
    Friend WithEvents txtFetchXML As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtFieldToUpdate As System.Windows.Forms.TextBox
    Friend WithEvents txtHeadings As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtFields As System.Windows.Forms.TextBox
End Class
