' Stand-in for DevExpress XtraBars (the ribbon, its pages, groups and bar items), which no registry
' serves. Called members only (LegalNotes, 001): a plain control with a tab per visible page and a
' button per item link; clicking a button clicks its item.
Imports System.ComponentModel

Namespace DevExpress.XtraBars

    Public Class BarShortcut
        Public ReadOnly Key As Keys
        Public Sub New(ByVal key As Keys)
            Me.Key = key
        End Sub
    End Class

    Public Class BarItem
        Public Caption As String = ""
        Public Glyph, LargeGlyph As Image
        Public GroupIndex, Id As Integer
        Public ItemShortcut As BarShortcut
        Public Name As String

        Public Sub PerformClick()
            OnClick()
        End Sub

        ''' <summary>
        ''' This stub's OnClick is empty and it has no ItemClick event, so PerformClick does nothing
        ''' unless a derived item overrides OnClick, whereas the real BarItem raises ItemClick.
        ''' </summary>
        Protected Friend Overridable Sub OnClick()
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraBars.Ribbon

    Public Enum ShowPageHeadersMode
        [Default]
        ShowOnMultiplePages
    End Enum

    Public Class RibbonPageGroup
        Public ReadOnly ItemLinks As New List(Of BarItem)
        Public Name, Text As String
    End Class

    Public Class RibbonPage
        Public ReadOnly Groups As New List(Of RibbonPageGroup)
        Public Name, Text As String
        Public Visible As Boolean = True
    End Class

    ''' <summary>Builds its tabs and buttons at EndInit, from the pages, groups and links set by then.</summary>
    Public Class RibbonControl
        Inherits Control
        Implements ISupportInitialize

        Public ReadOnly Items As New List(Of BarItem)
        Public ReadOnly Pages As New List(Of RibbonPage)
        Public ApplicationIcon As Image
        Public MaxItemId As Integer
        Public ShowPageHeadersMode As ShowPageHeadersMode
        Private ReadOnly mTabs As New TabControl With {.Dock = DockStyle.Fill}
        Private mSelected As RibbonPage

        Public Sub New()
            Controls.Add(mTabs)
            AddHandler mTabs.SelectedIndexChanged, Sub() If mTabs.SelectedTab IsNot Nothing Then mSelected = mTabs.SelectedTab.Tag
        End Sub

        Public Property SelectedPage As RibbonPage
            Get
                Return mSelected
            End Get
            Set(ByVal value As RibbonPage)
                mSelected = value
                For Each t As TabPage In mTabs.TabPages
                    If t.Tag Is value Then mTabs.SelectedTab = t
                Next
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        ''' <summary>
        ''' Tabs and buttons are built only here, so pages or links added or hidden after EndInit do
        ''' not show, unlike the real ribbon.
        ''' </summary>
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Dim selected As RibbonPage = mSelected
            mTabs.TabPages.Clear()
            For Each p As RibbonPage In Pages
                If Not p.Visible Then Continue For
                Dim t As New TabPage(p.Text) With {.Tag = p}
                Dim flow As New FlowLayoutPanel With {.Dock = DockStyle.Fill}
                For Each g As RibbonPageGroup In p.Groups
                    For Each item As BarItem In g.ItemLinks
                        Dim b As New Button With {.Text = item.Caption, .Name = item.Name, .AutoSize = True}
                        AddHandler b.Click, Sub() item.PerformClick()
                        flow.Controls.Add(b)
                    Next
                Next
                t.Controls.Add(flow)
                mTabs.TabPages.Add(t)
            Next
            SelectedPage = selected
        End Sub
    End Class

End Namespace
