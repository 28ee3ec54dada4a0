<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.SchedulerControl1 = New DevExpress.XtraScheduler.SchedulerControl
        Me.RibbonControl1 = New DevExpress.XtraBars.Ribbon.RibbonControl
        Me.ViewSelectorItem1 = New DevExpress.XtraScheduler.UI.ViewSelectorItem
        Me.ViewSelectorItem2 = New DevExpress.XtraScheduler.UI.ViewSelectorItem
        Me.ViewSelectorItem3 = New DevExpress.XtraScheduler.UI.ViewSelectorItem
        Me.ViewSelectorItem4 = New DevExpress.XtraScheduler.UI.ViewSelectorItem
        Me.ViewSelectorItem5 = New DevExpress.XtraScheduler.UI.ViewSelectorItem
        Me.ViewNavigatorBackwardItem1 = New DevExpress.XtraScheduler.UI.ViewNavigatorBackwardItem
        Me.ViewNavigatorForwardItem1 = New DevExpress.XtraScheduler.UI.ViewNavigatorForwardItem
        Me.ViewNavigatorTodayItem1 = New DevExpress.XtraScheduler.UI.ViewNavigatorTodayItem
        Me.ViewNavigatorZoomInItem1 = New DevExpress.XtraScheduler.UI.ViewNavigatorZoomInItem
        Me.ViewNavigatorZoomOutItem1 = New DevExpress.XtraScheduler.UI.ViewNavigatorZoomOutItem
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup
        Me.ViewSelectorRibbonPage1 = New DevExpress.XtraScheduler.UI.ViewSelectorRibbonPage
        Me.ViewSelectorRibbonPageGroup1 = New DevExpress.XtraScheduler.UI.ViewSelectorRibbonPageGroup
        Me.ViewNavigatorRibbonPage1 = New DevExpress.XtraScheduler.UI.ViewNavigatorRibbonPage
        Me.ViewNavigatorRibbonPageGroup1 = New DevExpress.XtraScheduler.UI.ViewNavigatorRibbonPageGroup
        Me.SchedulerStorage1 = New DevExpress.XtraScheduler.SchedulerStorage(Me.components)
        Me.appointmentsBS = New System.Windows.Forms.BindingSource(Me.components)
        Me.RibbonViewSelector1 = New DevExpress.XtraScheduler.UI.RibbonViewSelector(Me.components)
        Me.RibbonViewNavigator1 = New DevExpress.XtraScheduler.UI.RibbonViewNavigator
        Me.pnlDateNav = New DevExpress.XtraEditors.PanelControl
        Me.DateNavigator1 = New DevExpress.XtraScheduler.DateNavigator
        Me.utentiBS = New System.Windows.Forms.BindingSource(Me.components)
        Me.ResourcesComboBoxControl1 = New DevExpress.XtraScheduler.UI.ResourcesComboBoxControl
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdPreview = New System.Windows.Forms.Button
        Me.cmdRefresh = New System.Windows.Forms.Button
        CType(Me.SchedulerControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SchedulerStorage1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.appointmentsBS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RibbonViewSelector1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RibbonViewNavigator1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlDateNav, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlDateNav.SuspendLayout()
        CType(Me.DateNavigator1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.utentiBS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ResourcesComboBoxControl1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SchedulerControl1
        '
        Me.SchedulerControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.SchedulerControl1.Location = New System.Drawing.Point(0, 147)
        Me.SchedulerControl1.MenuManager = Me.RibbonControl1
        Me.SchedulerControl1.Name = "SchedulerControl1"
        Me.SchedulerControl1.Size = New System.Drawing.Size(725, 371)
        Me.SchedulerControl1.Start = New Date(2010, 5, 12, 0, 0, 0, 0)
        Me.SchedulerControl1.Storage = Me.SchedulerStorage1
        Me.SchedulerControl1.TabIndex = 0
        Me.SchedulerControl1.Text = "SchedulerControl1"
        Me.SchedulerControl1.Views.DayView.ResourcesPerPage = 3
        Me.SchedulerControl1.Views.DayView.TimeRulers.Add(New DevExpress.XtraScheduler.TimeRuler)
        Me.SchedulerControl1.Views.MonthView.ResourcesPerPage = 1
        Me.SchedulerControl1.Views.TimelineView.ResourcesPerPage = 5
        Me.SchedulerControl1.Views.WeekView.ResourcesPerPage = 2
        Me.SchedulerControl1.Views.WorkWeekView.ResourcesPerPage = 2
        Me.SchedulerControl1.Views.WorkWeekView.TimeRulers.Add(New DevExpress.XtraScheduler.TimeRuler)
        '
        'RibbonControl1
        '
        Me.RibbonControl1.ApplicationIcon = Nothing
        Me.RibbonControl1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RibbonControl1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.ViewSelectorItem1, Me.ViewSelectorItem2, Me.ViewSelectorItem3, Me.ViewSelectorItem4, Me.ViewSelectorItem5, Me.ViewNavigatorBackwardItem1, Me.ViewNavigatorForwardItem1, Me.ViewNavigatorTodayItem1, Me.ViewNavigatorZoomInItem1, Me.ViewNavigatorZoomOutItem1})
        Me.RibbonControl1.Location = New System.Drawing.Point(0, 0)
        Me.RibbonControl1.MaxItemId = 10
        Me.RibbonControl1.Name = "RibbonControl1"
        Me.RibbonControl1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1, Me.ViewSelectorRibbonPage1, Me.ViewNavigatorRibbonPage1})
        Me.RibbonControl1.SelectedPage = Me.ViewSelectorRibbonPage1
        Me.RibbonControl1.ShowPageHeadersMode = DevExpress.XtraBars.Ribbon.ShowPageHeadersMode.ShowOnMultiplePages
        Me.RibbonControl1.Size = New System.Drawing.Size(912, 141)
        '
        'ViewSelectorItem1
        '
        Me.ViewSelectorItem1.Glyph = CType(resources.GetObject("ViewSelectorItem1.Glyph"), System.Drawing.Image)
        Me.ViewSelectorItem1.GroupIndex = 1
        Me.ViewSelectorItem1.Id = 0
        Me.ViewSelectorItem1.ItemShortcut = New DevExpress.XtraBars.BarShortcut(CType((((((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt) _
                        Or System.Windows.Forms.Keys.Space) _
                        Or System.Windows.Forms.Keys.LButton) _
                        Or System.Windows.Forms.Keys.ShiftKey) _
                        Or System.Windows.Forms.Keys.Control) _
                        Or System.Windows.Forms.Keys.Alt, System.Windows.Forms.Keys))
        Me.ViewSelectorItem1.LargeGlyph = CType(resources.GetObject("ViewSelectorItem1.LargeGlyph"), System.Drawing.Image)
        Me.ViewSelectorItem1.Name = "ViewSelectorItem1"
        Me.ViewSelectorItem1.SchedulerViewType = DevExpress.XtraScheduler.SchedulerViewType.Day
        '
        'ViewSelectorItem2
        '
        Me.ViewSelectorItem2.Glyph = CType(resources.GetObject("ViewSelectorItem2.Glyph"), System.Drawing.Image)
        Me.ViewSelectorItem2.GroupIndex = 1
        Me.ViewSelectorItem2.Id = 1
        Me.ViewSelectorItem2.ItemShortcut = New DevExpress.XtraBars.BarShortcut(CType((((((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt) _
                        Or System.Windows.Forms.Keys.Space) _
                        Or System.Windows.Forms.Keys.RButton) _
                        Or System.Windows.Forms.Keys.ShiftKey) _
                        Or System.Windows.Forms.Keys.Control) _
                        Or System.Windows.Forms.Keys.Alt, System.Windows.Forms.Keys))
        Me.ViewSelectorItem2.LargeGlyph = CType(resources.GetObject("ViewSelectorItem2.LargeGlyph"), System.Drawing.Image)
        Me.ViewSelectorItem2.Name = "ViewSelectorItem2"
        Me.ViewSelectorItem2.SchedulerViewType = DevExpress.XtraScheduler.SchedulerViewType.WorkWeek
        '
        'ViewSelectorItem3
        '
        Me.ViewSelectorItem3.Glyph = CType(resources.GetObject("ViewSelectorItem3.Glyph"), System.Drawing.Image)
        Me.ViewSelectorItem3.GroupIndex = 1
        Me.ViewSelectorItem3.Id = 2
        Me.ViewSelectorItem3.ItemShortcut = New DevExpress.XtraBars.BarShortcut(CType(((((((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt) _
                        Or System.Windows.Forms.Keys.Space) _
                        Or System.Windows.Forms.Keys.LButton) _
                        Or System.Windows.Forms.Keys.RButton) _
                        Or System.Windows.Forms.Keys.ShiftKey) _
                        Or System.Windows.Forms.Keys.Control) _
                        Or System.Windows.Forms.Keys.Alt, System.Windows.Forms.Keys))
        Me.ViewSelectorItem3.LargeGlyph = CType(resources.GetObject("ViewSelectorItem3.LargeGlyph"), System.Drawing.Image)
        Me.ViewSelectorItem3.Name = "ViewSelectorItem3"
        Me.ViewSelectorItem3.SchedulerViewType = DevExpress.XtraScheduler.SchedulerViewType.Week
        '
        'ViewSelectorItem4
        '
        Me.ViewSelectorItem4.Glyph = CType(resources.GetObject("ViewSelectorItem4.Glyph"), System.Drawing.Image)
        Me.ViewSelectorItem4.GroupIndex = 1
        Me.ViewSelectorItem4.Id = 3
        Me.ViewSelectorItem4.ItemShortcut = New DevExpress.XtraBars.BarShortcut(CType((((((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt) _
                        Or System.Windows.Forms.Keys.Space) _
                        Or System.Windows.Forms.Keys.MButton) _
                        Or System.Windows.Forms.Keys.ShiftKey) _
                        Or System.Windows.Forms.Keys.Control) _
                        Or System.Windows.Forms.Keys.Alt, System.Windows.Forms.Keys))
        Me.ViewSelectorItem4.LargeGlyph = CType(resources.GetObject("ViewSelectorItem4.LargeGlyph"), System.Drawing.Image)
        Me.ViewSelectorItem4.Name = "ViewSelectorItem4"
        Me.ViewSelectorItem4.SchedulerViewType = DevExpress.XtraScheduler.SchedulerViewType.Month
        '
        'ViewSelectorItem5
        '
        Me.ViewSelectorItem5.Glyph = CType(resources.GetObject("ViewSelectorItem5.Glyph"), System.Drawing.Image)
        Me.ViewSelectorItem5.GroupIndex = 1
        Me.ViewSelectorItem5.Id = 4
        Me.ViewSelectorItem5.ItemShortcut = New DevExpress.XtraBars.BarShortcut(CType(((((((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt) _
                        Or System.Windows.Forms.Keys.Space) _
                        Or System.Windows.Forms.Keys.LButton) _
                        Or System.Windows.Forms.Keys.MButton) _
                        Or System.Windows.Forms.Keys.ShiftKey) _
                        Or System.Windows.Forms.Keys.Control) _
                        Or System.Windows.Forms.Keys.Alt, System.Windows.Forms.Keys))
        Me.ViewSelectorItem5.LargeGlyph = CType(resources.GetObject("ViewSelectorItem5.LargeGlyph"), System.Drawing.Image)
        Me.ViewSelectorItem5.Name = "ViewSelectorItem5"
        Me.ViewSelectorItem5.SchedulerViewType = DevExpress.XtraScheduler.SchedulerViewType.Timeline
        '
        'ViewNavigatorBackwardItem1
        '
        Me.ViewNavigatorBackwardItem1.Glyph = CType(resources.GetObject("ViewNavigatorBackwardItem1.Glyph"), System.Drawing.Image)
        Me.ViewNavigatorBackwardItem1.GroupIndex = 1
        Me.ViewNavigatorBackwardItem1.Id = 5
        Me.ViewNavigatorBackwardItem1.LargeGlyph = CType(resources.GetObject("ViewNavigatorBackwardItem1.LargeGlyph"), System.Drawing.Image)
        Me.ViewNavigatorBackwardItem1.Name = "ViewNavigatorBackwardItem1"
        '
        'ViewNavigatorForwardItem1
        '
        Me.ViewNavigatorForwardItem1.Glyph = CType(resources.GetObject("ViewNavigatorForwardItem1.Glyph"), System.Drawing.Image)
        Me.ViewNavigatorForwardItem1.GroupIndex = 1
        Me.ViewNavigatorForwardItem1.Id = 6
        Me.ViewNavigatorForwardItem1.LargeGlyph = CType(resources.GetObject("ViewNavigatorForwardItem1.LargeGlyph"), System.Drawing.Image)
        Me.ViewNavigatorForwardItem1.Name = "ViewNavigatorForwardItem1"
        '
        'ViewNavigatorTodayItem1
        '
        Me.ViewNavigatorTodayItem1.Glyph = CType(resources.GetObject("ViewNavigatorTodayItem1.Glyph"), System.Drawing.Image)
        Me.ViewNavigatorTodayItem1.GroupIndex = 1
        Me.ViewNavigatorTodayItem1.Id = 7
        Me.ViewNavigatorTodayItem1.LargeGlyph = CType(resources.GetObject("ViewNavigatorTodayItem1.LargeGlyph"), System.Drawing.Image)
        Me.ViewNavigatorTodayItem1.Name = "ViewNavigatorTodayItem1"
        '
        'ViewNavigatorZoomInItem1
        '
        Me.ViewNavigatorZoomInItem1.Glyph = CType(resources.GetObject("ViewNavigatorZoomInItem1.Glyph"), System.Drawing.Image)
        Me.ViewNavigatorZoomInItem1.GroupIndex = 1
        Me.ViewNavigatorZoomInItem1.Id = 8
        Me.ViewNavigatorZoomInItem1.ItemShortcut = New DevExpress.XtraBars.BarShortcut(CType((System.Windows.Forms.Keys.Control _
                        Or System.Windows.Forms.Keys.Add), System.Windows.Forms.Keys))
        Me.ViewNavigatorZoomInItem1.LargeGlyph = CType(resources.GetObject("ViewNavigatorZoomInItem1.LargeGlyph"), System.Drawing.Image)
        Me.ViewNavigatorZoomInItem1.Name = "ViewNavigatorZoomInItem1"
        '
        'ViewNavigatorZoomOutItem1
        '
        Me.ViewNavigatorZoomOutItem1.Glyph = CType(resources.GetObject("ViewNavigatorZoomOutItem1.Glyph"), System.Drawing.Image)
        Me.ViewNavigatorZoomOutItem1.GroupIndex = 1
        Me.ViewNavigatorZoomOutItem1.Id = 9
        Me.ViewNavigatorZoomOutItem1.ItemShortcut = New DevExpress.XtraBars.BarShortcut(CType((System.Windows.Forms.Keys.Control _
                        Or System.Windows.Forms.Keys.Subtract), System.Windows.Forms.Keys))
        Me.ViewNavigatorZoomOutItem1.LargeGlyph = CType(resources.GetObject("ViewNavigatorZoomOutItem1.LargeGlyph"), System.Drawing.Image)
        Me.ViewNavigatorZoomOutItem1.Name = "ViewNavigatorZoomOutItem1"
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Legal Notes"
        Me.RibbonPage1.Visible = False
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "RibbonPageGroup1"
        '
        'ViewSelectorRibbonPage1
        '
        Me.ViewSelectorRibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.ViewSelectorRibbonPageGroup1})
        Me.ViewSelectorRibbonPage1.Name = "ViewSelectorRibbonPage1"
        '
        'ViewSelectorRibbonPageGroup1
        '
        Me.ViewSelectorRibbonPageGroup1.ItemLinks.Add(Me.ViewSelectorItem1)
        Me.ViewSelectorRibbonPageGroup1.ItemLinks.Add(Me.ViewSelectorItem2)
        Me.ViewSelectorRibbonPageGroup1.ItemLinks.Add(Me.ViewSelectorItem3)
        Me.ViewSelectorRibbonPageGroup1.ItemLinks.Add(Me.ViewSelectorItem4)
        Me.ViewSelectorRibbonPageGroup1.ItemLinks.Add(Me.ViewSelectorItem5)
        Me.ViewSelectorRibbonPageGroup1.Name = "ViewSelectorRibbonPageGroup1"
        '
        'ViewNavigatorRibbonPage1
        '
        Me.ViewNavigatorRibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.ViewNavigatorRibbonPageGroup1})
        Me.ViewNavigatorRibbonPage1.Name = "ViewNavigatorRibbonPage1"
        '
        'ViewNavigatorRibbonPageGroup1
        '
        Me.ViewNavigatorRibbonPageGroup1.ItemLinks.Add(Me.ViewNavigatorBackwardItem1)
        Me.ViewNavigatorRibbonPageGroup1.ItemLinks.Add(Me.ViewNavigatorForwardItem1)
        Me.ViewNavigatorRibbonPageGroup1.ItemLinks.Add(Me.ViewNavigatorTodayItem1)
        Me.ViewNavigatorRibbonPageGroup1.ItemLinks.Add(Me.ViewNavigatorZoomInItem1)
        Me.ViewNavigatorRibbonPageGroup1.ItemLinks.Add(Me.ViewNavigatorZoomOutItem1)
        Me.ViewNavigatorRibbonPageGroup1.Name = "ViewNavigatorRibbonPageGroup1"
        '
        'SchedulerStorage1
        '
        Me.SchedulerStorage1.Resources.DataSource = Me.appointmentsBS
        '
        'RibbonViewSelector1
        '
        Me.RibbonViewSelector1.RibbonControl = Me.RibbonControl1
        Me.RibbonViewSelector1.SchedulerControl = Me.SchedulerControl1
        '
        'RibbonViewNavigator1
        '
        Me.RibbonViewNavigator1.RibbonControl = Me.RibbonControl1
        Me.RibbonViewNavigator1.SchedulerControl = Me.SchedulerControl1
        '
        'pnlDateNav
        '
        Me.pnlDateNav.Controls.Add(Me.DateNavigator1)
        Me.pnlDateNav.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlDateNav.Location = New System.Drawing.Point(731, 141)
        Me.pnlDateNav.Name = "pnlDateNav"
        Me.pnlDateNav.Size = New System.Drawing.Size(181, 389)
        Me.pnlDateNav.TabIndex = 2
        '
        'DateNavigator1
        '
        Me.DateNavigator1.Dock = System.Windows.Forms.DockStyle.Right
        Me.DateNavigator1.HotDate = Nothing
        Me.DateNavigator1.Location = New System.Drawing.Point(0, 2)
        Me.DateNavigator1.Name = "DateNavigator1"
        Me.DateNavigator1.SchedulerControl = Me.SchedulerControl1
        Me.DateNavigator1.Size = New System.Drawing.Size(179, 385)
        Me.DateNavigator1.TabIndex = 0
        '
        'ResourcesComboBoxControl1
        '
        Me.ResourcesComboBoxControl1.Location = New System.Drawing.Point(274, 98)
        Me.ResourcesComboBoxControl1.MenuManager = Me.RibbonControl1
        Me.ResourcesComboBoxControl1.Name = "ResourcesComboBoxControl1"
        Me.ResourcesComboBoxControl1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)})
        Me.ResourcesComboBoxControl1.SchedulerControl = Me.SchedulerControl1
        Me.ResourcesComboBoxControl1.Size = New System.Drawing.Size(157, 20)
        Me.ResourcesComboBoxControl1.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label1.Location = New System.Drawing.Point(271, 72)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Risorsa responsabile"
        '
        'cmdPreview
        '
        Me.cmdPreview.Location = New System.Drawing.Point(479, 96)
        Me.cmdPreview.Name = "cmdPreview"
        Me.cmdPreview.Size = New System.Drawing.Size(92, 23)
        Me.cmdPreview.TabIndex = 8
        Me.cmdPreview.Text = "Anteprima"
        Me.cmdPreview.UseVisualStyleBackColor = True
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Location = New System.Drawing.Point(633, 95)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(92, 23)
        Me.cmdRefresh.TabIndex = 10
        Me.cmdRefresh.Text = "Refresh"
        Me.cmdRefresh.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(912, 530)
        Me.Controls.Add(Me.cmdRefresh)
        Me.Controls.Add(Me.cmdPreview)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ResourcesComboBoxControl1)
        Me.Controls.Add(Me.pnlDateNav)
        Me.Controls.Add(Me.RibbonControl1)
        Me.Controls.Add(Me.SchedulerControl1)
        Me.Name = "frmMain"
        Me.Text = "Legal Notes"
        CType(Me.SchedulerControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SchedulerStorage1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.appointmentsBS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonViewSelector1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonViewNavigator1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlDateNav, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlDateNav.ResumeLayout(False)
        CType(Me.DateNavigator1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.utentiBS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ResourcesComboBoxControl1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SchedulerControl1 As DevExpress.XtraScheduler.SchedulerControl
    Friend WithEvents SchedulerStorage1 As DevExpress.XtraScheduler.SchedulerStorage
    Friend WithEvents RibbonControl1 As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents ViewSelectorItem1 As DevExpress.XtraScheduler.UI.ViewSelectorItem
    Friend WithEvents ViewSelectorItem2 As DevExpress.XtraScheduler.UI.ViewSelectorItem
    Friend WithEvents ViewSelectorItem3 As DevExpress.XtraScheduler.UI.ViewSelectorItem
    Friend WithEvents ViewSelectorItem4 As DevExpress.XtraScheduler.UI.ViewSelectorItem
    Friend WithEvents ViewSelectorItem5 As DevExpress.XtraScheduler.UI.ViewSelectorItem
    Friend WithEvents ViewNavigatorBackwardItem1 As DevExpress.XtraScheduler.UI.ViewNavigatorBackwardItem
    Friend WithEvents ViewNavigatorForwardItem1 As DevExpress.XtraScheduler.UI.ViewNavigatorForwardItem
    Friend WithEvents ViewNavigatorTodayItem1 As DevExpress.XtraScheduler.UI.ViewNavigatorTodayItem
    Friend WithEvents ViewNavigatorZoomInItem1 As DevExpress.XtraScheduler.UI.ViewNavigatorZoomInItem
    Friend WithEvents ViewNavigatorZoomOutItem1 As DevExpress.XtraScheduler.UI.ViewNavigatorZoomOutItem
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents ViewSelectorRibbonPage1 As DevExpress.XtraScheduler.UI.ViewSelectorRibbonPage
    Friend WithEvents ViewSelectorRibbonPageGroup1 As DevExpress.XtraScheduler.UI.ViewSelectorRibbonPageGroup
    Friend WithEvents ViewNavigatorRibbonPage1 As DevExpress.XtraScheduler.UI.ViewNavigatorRibbonPage
    Friend WithEvents ViewNavigatorRibbonPageGroup1 As DevExpress.XtraScheduler.UI.ViewNavigatorRibbonPageGroup
    Friend WithEvents RibbonViewSelector1 As DevExpress.XtraScheduler.UI.RibbonViewSelector
    Friend WithEvents RibbonViewNavigator1 As DevExpress.XtraScheduler.UI.RibbonViewNavigator
    Friend WithEvents pnlDateNav As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DateNavigator1 As DevExpress.XtraScheduler.DateNavigator
    Friend WithEvents appointmentsBS As System.Windows.Forms.BindingSource
    Friend WithEvents utentiBS As System.Windows.Forms.BindingSource
    Friend WithEvents ResourcesComboBoxControl1 As DevExpress.XtraScheduler.UI.ResourcesComboBoxControl
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdPreview As System.Windows.Forms.Button
    Friend WithEvents cmdRefresh As System.Windows.Forms.Button

End Class
