' Stand-in for DevExpress XtraEditors (LookUpEdit and its repository item, LookUpColumnInfo,
' EditorButton, ClosedEventArgs and their enums) and DevExpress.Utils.DefaultBoolean, which no
' registry serves. Called members only: a plain editor over its DataSource, built on a ComboBox.

Namespace DevExpress.Utils

    Public Enum DefaultBoolean
        [True]
        [False]
        [Default]
    End Enum

End Namespace

Namespace DevExpress.XtraEditors.Controls

    Public Enum BorderStyles
        [Default]
        Office2003
    End Enum

    Public Enum ButtonPredefines
        Combo
        Down
        Glyph
    End Enum

    Public Enum SearchMode
        OnlyInPopup
        AutoFilter
    End Enum

    Public Enum TextEditStyles
        Standard
    End Enum

    Public Class ClosedEventArgs
        Inherits EventArgs
    End Class

    Public Class EditorButton
        Public Kind As ButtonPredefines
        Public Sub New(ByVal kind As ButtonPredefines)
            Me.Kind = kind
        End Sub
    End Class

    Public Class EditorButtonCollection
        Inherits List(Of EditorButton)
    End Class

    Public Class LookUpColumnInfo
        Public FieldName As String, Width As Integer, Caption As String
        Public Visible As Boolean = True
        Public Sub New(ByVal fieldName As String, ByVal width As Integer, ByVal caption As String)
            Me.FieldName = fieldName
            Me.Width = width
            Me.Caption = caption
        End Sub
    End Class

    Public Class LookUpColumnInfoCollection
        Inherits List(Of LookUpColumnInfo)
        Default Public Overloads ReadOnly Property Item(ByVal fieldName As String) As LookUpColumnInfo
            Get
                Return Find(Function(c) c.FieldName = fieldName)
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>The lookup's settings; DataSource, DisplayMember and ValueMember go to its editor.</summary>
    Public Class RepositoryItemLookUpEdit
        Implements System.ComponentModel.ISupportInitialize

        Private ReadOnly mOwner As LookUpEdit
        Public ReadOnly Columns As New Controls.LookUpColumnInfoCollection
        Public ReadOnly Buttons As New Controls.EditorButtonCollection
        Public BorderStyle As Controls.BorderStyles
        Public SearchMode As Controls.SearchMode
        Public TextEditStyle As Controls.TextEditStyles
        Public AllowNullInput As Utils.DefaultBoolean
        Public ShowFooter, ShowLines, HotTrackItems, ImmediatePopup As Boolean
        Public AutoSearchColumnIndex As Integer

        Friend Sub New(ByVal owner As LookUpEdit)
            mOwner = owner
        End Sub

        Public Property DataSource As Object
            Get
                Return mOwner.DataSource
            End Get
            Set(ByVal value As Object)
                mOwner.Bind(value)
            End Set
        End Property

        Public Property DisplayMember As String
            Get
                Return mOwner.DisplayMember
            End Get
            Set(ByVal value As String)
                mOwner.DisplayMember = value
            End Set
        End Property

        Public Property ValueMember As String
            Get
                Return mOwner.ValueMember
            End Get
            Set(ByVal value As String)
                mOwner.ValueMember = value
            End Set
        End Property

        Public Property PopupWidth As Integer
            Get
                Return mOwner.DropDownWidth
            End Get
            Set(ByVal value As Integer)
                mOwner.DropDownWidth = value
            End Set
        End Property

        Public Sub BeginUpdate()
            mOwner.BeginUpdate()
        End Sub

        Public Sub EndUpdate()
            mOwner.EndUpdate()
        End Sub

        ''' <summary>The DisplayMember text of the row whose ValueMember equals value; "" when none does.</summary>
        Public Function GetDisplayText(ByVal value As Object) As String
            Dim i As Integer = mOwner.FindRow(value)
            If i < 0 Then Return ""
            Return mOwner.GetItemText(mOwner.Items(i))
        End Function

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

    End Class

End Namespace

Namespace DevExpress.XtraEditors

    ''' <summary>
    ''' Shows DisplayMember of its DataSource rows. EditValue selects the row whose ValueMember
    ''' equals it (compared as text); picking a row or typing its display text sets EditValue to
    ''' that row's ValueMember. Closed is raised when the list closes.
    ''' </summary>
    Public Class LookUpEdit
        Inherits ComboBox

        Public ReadOnly Property Properties As Repository.RepositoryItemLookUpEdit
        Public Event Closed(ByVal sender As Object, ByVal e As Controls.ClosedEventArgs)
        Private mEditValue As Object
        Private mBinding As Boolean

        Public Sub New()
            Properties = New Repository.RepositoryItemLookUpEdit(Me)
            ' Each lookup keeps its own position even when several share one DataSource.
            BindingContext = New BindingContext
        End Sub

        Public Property EditValue As Object
            Get
                Return mEditValue
            End Get
            Set(ByVal value As Object)
                mEditValue = value
                mBinding = True
                SelectedIndex = FindRow(value)
                mBinding = False
            End Set
        End Property

        ''' <summary>The selected row's index; -1 selects none and clears EditValue.</summary>
        Public Property ItemIndex As Integer
            Get
                Return SelectedIndex
            End Get
            Set(ByVal value As Integer)
                EditValue = If(value < 0, Nothing, FilterItemOnProperty(Items(value), ValueMember))
            End Set
        End Property

        ''' <summary>The field's value in the selected row; Nothing when no row is selected or the row has no such field.</summary>
        Public Function GetColumnValue(ByVal fieldName As String) As Object
            If SelectedIndex < 0 Then Return Nothing
            If System.ComponentModel.TypeDescriptor.GetProperties(SelectedItem).Find(fieldName, True) Is Nothing Then Return Nothing
            Return FilterItemOnProperty(SelectedItem, fieldName)
        End Function

        Friend Sub Bind(ByVal value As Object)
            mBinding = True
            DataSource = value
            SelectedIndex = FindRow(mEditValue)
            mBinding = False
        End Sub

        Friend Function FindRow(ByVal value As Object) As Integer
            If value Is Nothing OrElse String.IsNullOrEmpty(ValueMember) Then Return -1
            For i As Integer = 0 To Items.Count - 1
                If Convert.ToString(FilterItemOnProperty(Items(i), ValueMember)) = Convert.ToString(value) Then Return i
            Next
            Return -1
        End Function

        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            If Not mBinding AndAlso SelectedIndex >= 0 Then mEditValue = SelectedValue
            MyBase.OnSelectedIndexChanged(e)
        End Sub

        Protected Overrides Sub OnDropDownClosed(ByVal e As EventArgs)
            MyBase.OnDropDownClosed(e)
            RaiseEvent Closed(Me, New Controls.ClosedEventArgs)
        End Sub

    End Class

End Namespace
