<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReport
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents dstReportData As AltaVel.dstReportHistory
    Friend WithEvents dvReportData As System.Data.DataView
    Friend WithEvents datStart As System.Windows.Forms.DateTimePicker
    Friend WithEvents datStop As System.Windows.Forms.DateTimePicker
    Friend WithEvents lvSpamReport As System.Windows.Forms.ListView
    Friend WithEvents imgSelect As System.Windows.Forms.ImageList
    Friend WithEvents colReportDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents colID As System.Windows.Forms.ColumnHeader
    Friend WithEvents colSpamSender As System.Windows.Forms.ColumnHeader
    Friend WithEvents colAdverstiser As System.Windows.Forms.ColumnHeader
    Friend WithEvents colUnsubscribeStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents colTrustLevel As System.Windows.Forms.ColumnHeader
    Friend WithEvents colBlockStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblOptOutsPosted As System.Windows.Forms.Label
    Friend WithEvents lblEmailsProcessed As System.Windows.Forms.Label
    Friend WithEvents lblSpamFound As System.Windows.Forms.Label
    Friend WithEvents cmdBuildReport As System.Windows.Forms.Button
    Friend WithEvents lblMessagesProcessed As System.Windows.Forms.Label
    Friend WithEvents lblReports As System.Windows.Forms.Label
    Friend WithEvents lblStart As System.Windows.Forms.Label
    Friend WithEvents lblEnd As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmReport))
        Me.datStart = New System.Windows.Forms.DateTimePicker()
        Me.datStop = New System.Windows.Forms.DateTimePicker()
        Me.dstReportData = New AltaVel.dstReportHistory()
        Me.cmdBuildReport = New System.Windows.Forms.Button()
        Me.dvReportData = New System.Data.DataView()
        Me.lblStart = New System.Windows.Forms.Label()
        Me.lblEnd = New System.Windows.Forms.Label()
        Me.lvSpamReport = New System.Windows.Forms.ListView()
        Me.colID = New System.Windows.Forms.ColumnHeader()
        Me.colReportDate = New System.Windows.Forms.ColumnHeader()
        Me.colSpamSender = New System.Windows.Forms.ColumnHeader()
        Me.colAdverstiser = New System.Windows.Forms.ColumnHeader()
        Me.colUnsubscribeStatus = New System.Windows.Forms.ColumnHeader()
        Me.colTrustLevel = New System.Windows.Forms.ColumnHeader()
        Me.colBlockStatus = New System.Windows.Forms.ColumnHeader()
        Me.imgSelect = New System.Windows.Forms.ImageList(Me.components)
        Me.lblOptOutsPosted = New System.Windows.Forms.Label()
        Me.lblEmailsProcessed = New System.Windows.Forms.Label()
        Me.lblSpamFound = New System.Windows.Forms.Label()
        Me.lblMessagesProcessed = New System.Windows.Forms.Label()
        Me.lblReports = New System.Windows.Forms.Label()
        CType(Me.dstReportData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dvReportData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'datStart
        '
        Me.datStart.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.datStart.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.datStart.Location = New System.Drawing.Point(400, 63)
        Me.datStart.Name = "datStart"
        Me.datStart.Size = New System.Drawing.Size(96, 21)
        Me.datStart.TabIndex = 0
        '
        'datStop
        '
        Me.datStop.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.datStop.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.datStop.Location = New System.Drawing.Point(512, 63)
        Me.datStop.Name = "datStop"
        Me.datStop.Size = New System.Drawing.Size(88, 21)
        Me.datStop.TabIndex = 1
        '
        'dstReportData
        '
        Me.dstReportData.DataSetName = "NewDataSet"
        Me.dstReportData.Locale = New System.Globalization.CultureInfo("en-US")
        '
        'cmdBuildReport
        '
        Me.cmdBuildReport.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.cmdBuildReport.Location = New System.Drawing.Point(616, 61)
        Me.cmdBuildReport.Name = "cmdBuildReport"
        Me.cmdBuildReport.Size = New System.Drawing.Size(80, 24)
        Me.cmdBuildReport.TabIndex = 3
        Me.cmdBuildReport.Text = "Build Report"
        '
        'dvReportData
        '
        Me.dvReportData.Table = Me.dstReportData.ReportHistory
        '
        'lblStart
        '
        Me.lblStart.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStart.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.lblStart.Location = New System.Drawing.Point(400, 49)
        Me.lblStart.Name = "lblStart"
        Me.lblStart.Size = New System.Drawing.Size(100, 13)
        Me.lblStart.TabIndex = 5
        Me.lblStart.Text = "Start"
        '
        'lblEnd
        '
        Me.lblEnd.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEnd.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.lblEnd.Location = New System.Drawing.Point(512, 49)
        Me.lblEnd.Name = "lblEnd"
        Me.lblEnd.Size = New System.Drawing.Size(93, 14)
        Me.lblEnd.TabIndex = 6
        Me.lblEnd.Text = "End"
        '
        'lvSpamReport
        '
        Me.lvSpamReport.AllowColumnReorder = True
        Me.lvSpamReport.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lvSpamReport.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colID, Me.colReportDate, Me.colSpamSender, Me.colAdverstiser, Me.colUnsubscribeStatus, Me.colTrustLevel, Me.colBlockStatus})
        Me.lvSpamReport.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvSpamReport.ForeColor = System.Drawing.SystemColors.MenuText
        Me.lvSpamReport.FullRowSelect = True
        Me.lvSpamReport.GridLines = True
        Me.lvSpamReport.Location = New System.Drawing.Point(23, 110)
        Me.lvSpamReport.Name = "lvSpamReport"
        Me.lvSpamReport.Size = New System.Drawing.Size(678, 221)
        Me.lvSpamReport.SmallImageList = Me.imgSelect
        Me.lvSpamReport.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvSpamReport.TabIndex = 7
        Me.lvSpamReport.View = System.Windows.Forms.View.Details
        '
        'colID
        '
        Me.colID.Text = ""
        Me.colID.Width = 67
        '
        'colReportDate
        '
        Me.colReportDate.Text = "Report Date"
        Me.colReportDate.Width = 96
        '
        'colSpamSender
        '
        Me.colSpamSender.Text = "Spam Sender"
        Me.colSpamSender.Width = 100
        '
        'colAdverstiser
        '
        Me.colAdverstiser.Text = "Advertiser(s)"
        Me.colAdverstiser.Width = 102
        '
        'colUnsubscribeStatus
        '
        Me.colUnsubscribeStatus.Text = "Unsubscribe Status"
        Me.colUnsubscribeStatus.Width = 132
        '
        'colTrustLevel
        '
        Me.colTrustLevel.Text = "Trust Level"
        Me.colTrustLevel.Width = 84
        '
        'colBlockStatus
        '
        Me.colBlockStatus.Text = "Block Status"
        Me.colBlockStatus.Width = 78
        '
        'imgSelect
        '
        Me.imgSelect.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imgSelect.ImageSize = New System.Drawing.Size(55, 17)
        Me.imgSelect.ImageStream = CType(resources.GetObject("imgSelect.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgSelect.TransparentColor = System.Drawing.Color.Transparent
        '
        'lblOptOutsPosted
        '
        Me.lblOptOutsPosted.BackColor = System.Drawing.Color.Transparent
        Me.lblOptOutsPosted.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOptOutsPosted.Location = New System.Drawing.Point(24, 85)
        Me.lblOptOutsPosted.Name = "lblOptOutsPosted"
        Me.lblOptOutsPosted.Size = New System.Drawing.Size(264, 16)
        Me.lblOptOutsPosted.TabIndex = 14
        Me.lblOptOutsPosted.Text = "0"
        Me.lblOptOutsPosted.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblEmailsProcessed
        '
        Me.lblEmailsProcessed.BackColor = System.Drawing.Color.Transparent
        Me.lblEmailsProcessed.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmailsProcessed.Location = New System.Drawing.Point(24, 69)
        Me.lblEmailsProcessed.Name = "lblEmailsProcessed"
        Me.lblEmailsProcessed.Size = New System.Drawing.Size(272, 16)
        Me.lblEmailsProcessed.TabIndex = 15
        Me.lblEmailsProcessed.Text = "0"
        Me.lblEmailsProcessed.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSpamFound
        '
        Me.lblSpamFound.BackColor = System.Drawing.Color.Transparent
        Me.lblSpamFound.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSpamFound.Location = New System.Drawing.Point(24, 53)
        Me.lblSpamFound.Name = "lblSpamFound"
        Me.lblSpamFound.Size = New System.Drawing.Size(264, 16)
        Me.lblSpamFound.TabIndex = 16
        Me.lblSpamFound.Text = "0"
        Me.lblSpamFound.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMessagesProcessed
        '
        Me.lblMessagesProcessed.BackColor = System.Drawing.Color.Transparent
        Me.lblMessagesProcessed.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessagesProcessed.Location = New System.Drawing.Point(24, 37)
        Me.lblMessagesProcessed.Name = "lblMessagesProcessed"
        Me.lblMessagesProcessed.Size = New System.Drawing.Size(264, 16)
        Me.lblMessagesProcessed.TabIndex = 17
        Me.lblMessagesProcessed.Text = "0"
        Me.lblMessagesProcessed.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblReports
        '
        Me.lblReports.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReports.Location = New System.Drawing.Point(24, 16)
        Me.lblReports.Name = "lblReports"
        Me.lblReports.Size = New System.Drawing.Size(280, 24)
        Me.lblReports.TabIndex = 47
        Me.lblReports.Text = "Spam Statistics"
        '
        'frmReport
        '
        Me.AutoScale = False
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(720, 352)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblReports)
        Me.Controls.Add(Me.lblMessagesProcessed)
        Me.Controls.Add(Me.lblSpamFound)
        Me.Controls.Add(Me.lblOptOutsPosted)
        Me.Controls.Add(Me.lblEmailsProcessed)
        Me.Controls.Add(Me.lblEnd)
        Me.Controls.Add(Me.lblStart)
        Me.Controls.Add(Me.cmdBuildReport)
        Me.Controls.Add(Me.datStop)
        Me.Controls.Add(Me.datStart)
        Me.Controls.Add(Me.lvSpamReport)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReport"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "SellaRa Reports"
        CType(Me.dstReportData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dvReportData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
