' Stand-in for Microsoft.Office.Core, Office's command bars: the members that the add-in (003) and
' the stand-in host call. Bars and controls live in memory; the host shows each visible bar as a
' row of buttons and runs Execute when one is clicked. Also the picture object that the add-in's
' PictureDispConverter makes from an image, which OLE makes on Windows.

Namespace Microsoft.Office.Core

    Public Enum MsoBarPosition
        msoBarTop
    End Enum

    Public Enum MsoControlType
        msoControlButton
    End Enum

    Public Enum MsoButtonStyle
        msoButtonIconAndCaption
    End Enum

    Public Class CommandBars
        Implements IEnumerable
        Private ReadOnly _Bars As New List(Of CommandBar)

        ''' <summary>A new bar is hidden until Visible is set. Position, MenuBar and Temporary change nothing here.</summary>
        Public Function Add(Optional ByVal Name As String = "", Optional ByVal Position As MsoBarPosition = MsoBarPosition.msoBarTop, Optional ByVal MenuBar As Boolean = False, Optional ByVal Temporary As Boolean = False) As CommandBar
            Dim bar As New CommandBar(Me, Name)
            _Bars.Add(bar)
            Return bar
        End Function

        ''' <summary>The bar with this name, or Nothing.</summary>
        Default Public ReadOnly Property Item(ByVal Index As String) As CommandBar
            Get
                Return _Bars.Find(Function(b) b.Name = Index)
            End Get
        End Property

        Friend Sub Remove(ByVal bar As CommandBar)
            _Bars.Remove(bar)
        End Sub

        ''' <summary>Walks a copy, so a bar can be deleted on the way.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _Bars.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class CommandBar
        Private ReadOnly _Owner As CommandBars
        Public ReadOnly Property Name As String
        Public Property Visible As Boolean
        Public ReadOnly Property Controls As New CommandBarControls

        Friend Sub New(ByVal owner As CommandBars, ByVal name As String)
            _Owner = owner
            Me.Name = name
        End Sub

        Public Sub Delete()
            _Owner.Remove(Me)
        End Sub
    End Class

    Public Class CommandBarControls
        Implements IEnumerable
        Private ReadOnly _Controls As New List(Of CommandBarControl)

        ''' <summary>A new button, at position Before (1 is first) when the bar has that many, else last.</summary>
        Public Function Add(Optional ByVal Type As MsoControlType = MsoControlType.msoControlButton, Optional ByVal Before As Integer = 0, Optional ByVal Temporary As Boolean = False) As CommandBarControl
            Dim control As New CommandBarButton(Me)
            If Before > 0 AndAlso Before <= _Controls.Count Then
                _Controls.Insert(Before - 1, control)
            Else
                _Controls.Add(control)
            End If
            Return control
        End Function

        Friend Sub Remove(ByVal control As CommandBarControl)
            _Controls.Remove(control)
        End Sub

        ''' <summary>Walks a copy, so a control can be deleted on the way.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _Controls.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class CommandBarControl
        Private ReadOnly _Owner As CommandBarControls
        Public Property Caption As String = ""
        Public Property Tag As String = ""
        Public Property TooltipText As String = ""
        Public Property BeginGroup As Boolean

        Friend Sub New(ByVal owner As CommandBarControls)
            _Owner = owner
        End Sub

        Public Sub Delete()
            _Owner.Remove(Me)
        End Sub

        ''' <summary>What a click on the control does.</summary>
        Public Overridable Sub Execute()
        End Sub
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl
        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)
        Public Property Picture As stdole.IPictureDisp
        Public Property Mask As stdole.IPictureDisp
        Public Property Style As MsoButtonStyle

        Friend Sub New(ByVal owner As CommandBarControls)
            MyBase.New(owner)
        End Sub

        Public Overrides Sub Execute()
            Dim cancel As Boolean
            RaiseEvent Click(Me, cancel)
        End Sub
    End Class

    ''' <summary>
    ''' A picture object over a .NET image, as OLE makes one for AxHost.GetIPictureDispFromPicture.
    ''' Width and Height are in HIMETRIC (0.01 mm), as OLE gives them; the GDI handles are not kept.
    ''' </summary>
    Public NotInheritable Class ImagePicture
        Implements stdole.IPictureDisp
        Public ReadOnly Property Image As Image

        Public Sub New(ByVal image As Image)
            Me.Image = image
        End Sub

        Public ReadOnly Property Type() As Short Implements stdole.IPictureDisp.Type
            Get
                Return 1 ' a bitmap
            End Get
        End Property

        Public ReadOnly Property Width() As Integer Implements stdole.IPictureDisp.Width
            Get
                Return CInt(Image.Width * 2540 / Image.HorizontalResolution)
            End Get
        End Property

        Public ReadOnly Property Height() As Integer Implements stdole.IPictureDisp.Height
            Get
                Return CInt(Image.Height * 2540 / Image.VerticalResolution)
            End Get
        End Property

        Public ReadOnly Property Handle() As Integer Implements stdole.IPictureDisp.Handle
            Get
                Throw New NotSupportedException()
            End Get
        End Property

        Public Property hPal() As Integer Implements stdole.IPictureDisp.hPal
            Get
                Throw New NotSupportedException()
            End Get
            Set(ByVal value As Integer)
                Throw New NotSupportedException()
            End Set
        End Property

        Public Sub Render(ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal cxSrc As Integer, ByVal cySrc As Integer, ByVal prcWBounds As IntPtr) Implements stdole.IPictureDisp.Render
            Throw New NotSupportedException()
        End Sub
    End Class

End Namespace
