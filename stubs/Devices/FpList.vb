' Stand-in for the FarPoint list control (IFPList, its ListFactory and the FPList* enums) that
' frmVirtPP creates from the wrapper assembly ocxw_flp32x20 (ActiveX control). It is a real list box:
' rows of tab-separated columns, one selected row, and the GotFocus, LostFocus and SelChange events.
Option Strict Off
Option Explicit On

Imports System.ComponentModel

Namespace ocxw_flp32x20

    Public Enum FPListSorted
        None = 0
        Ascending = 1
    End Enum

    Public Enum FPListMultiSelect
        None = 0
    End Enum

    Public Enum FPListAutoSearch
        SingleChar = 1
    End Enum

    Public Enum FPListSearchMethod
        [Default] = 0
    End Enum

    Public Enum FPListDataSync
        Both = 3
    End Enum

    Public Enum FPList3DInsideStyle
        Flat = 0
    End Enum

    Public Enum FPList3DOutsideStyle
        Flat = 0
    End Enum

    Public Enum FPListBorderStyle
        None = 0
        FixedSingle = 1
    End Enum

    Public Enum FPListScrollBar
        None = 0
        Automatic = 1
    End Enum

    Public Enum FPListColResize
        Off = 0
    End Enum

    Public Enum FPListColDragDrop
        Off = 0
    End Enum

    Public Enum FPListDataAutoSizeCols
        Best = 2
    End Enum

    Public Enum FPListExtendCol
        None = 0
    End Enum

    Public Enum FPListExtendRow
        None = 0
    End Enum

    ''' <summary>The list as frmVirtPP's designer and code see it.</summary>
    Public Interface IFPList
        Property Size As Size
        Property Location As Point
        Property TabIndex As Integer
        Property BackColor As Color
        Property ForeColor As Color
        Property Font As Font
        ''' <summary>Text of the selected row.</summary>
        Property Text As String
        ReadOnly Property Width As Integer
        Property Columns As Short
        Property Sorted As FPListSorted
        Property SelDrawFocusRect As Boolean
        Property ColumnSeparatorChar As Short
        Property ColumnSearch As Short
        Property ColumnWidthScale As Integer
        Property RowHeight As Integer
        Property MultiSelect As FPListMultiSelect
        Property WrapList As Boolean
        Property WrapWidth As Integer
        Property SelMax As Integer
        Property AutoSearch As FPListAutoSearch
        Property SearchMethod As FPListSearchMethod
        Property VirtualMode As Boolean
        Property VRowCount As Integer
        Property DataSync As FPListDataSync
        Property ThreeDInsideStyle As FPList3DInsideStyle
        Property ThreeDInsideHighlightColor As Color
        Property ThreeDInsideShadowColor As Color
        Property ThreeDInsideWidth As Short
        Property ThreeDOutsideStyle As FPList3DOutsideStyle
        Property ThreeDOutsideHighlightColor As Color
        Property ThreeDOutsideShadowColor As Color
        Property ThreeDOutsideWidth As Short
        Property ThreeDFrameWidth As Short
        Property BorderStyle As FPListBorderStyle
        Property BorderColor As Color
        Property BorderWidth As Short
        Property ThreeDOnFocusInvert As Boolean
        Property ThreeDFrameColor As Color
        Property Appearance As Short
        Property BorderDropShadow As Short
        Property BorderDropShadowColor As Color
        Property BorderDropShadowWidth As Short
        Property ScrollHScale As Integer
        Property ScrollHInc As Short
        Property ColsFrozen As Short
        Property ScrollBarV As FPListScrollBar
        Property NoIntegralHeight As Boolean
        Property HighestPrecedence As Short
        Property AllowColResize As FPListColResize
        Property AllowColDragDrop As FPListColDragDrop
        Property [ReadOnly] As Boolean
        Property VScrollSpecial As Boolean
        Property VScrollSpecialType As Short
        Property EnableKeyEvents As Boolean
        Property EnableTopChangeEvent As Boolean
        Property DataAutoHeadings As Boolean
        Property DataAutoSizeCols As FPListDataAutoSizeCols
        Property SearchIgnoreCase As Boolean
        Property ScrollBarH As FPListScrollBar
        Property ColumnEdit As Short
        Property ColumnBound As Short
        Property Style As Short
        Property MaxDrop As Short
        Property ListWidth As Integer
        Property EditHeight As Integer
        Property GrayAreaColor As Color
        Property ListLeftOffset As Integer
        Property ComboGap As Short
        Property MaxEditLen As Short
        Property VirtualPageSize As Integer
        Property VirtualPagesAhead As Integer
        Property ExtendCol As FPListExtendCol
        Property ColumnLevels As Short
        Property ListGrayAreaColor As Color
        Property GroupHeaderHeight As Integer
        Property GroupHeaderShow As Boolean
        Property AllowGrpResize As FPListColResize
        Property AllowGrpDragDrop As FPListColDragDrop
        Property MergeAdjustView As Boolean
        Property ColumnHeaderShow As Boolean
        Property ColumnHeaderHeight As Integer
        Property GrpsFrozen As Short
        Property BorderGrayAreaColor As Color
        Property ExtendRow As FPListExtendRow
        ''' <summary>Current column, the one ColWidth applies to.</summary>
        Property Col As Integer
        ''' <summary>Width of the current column, in pixels.</summary>
        Property ColWidth As Integer
        ''' <summary>Selected row (0-based), -1 for none.</summary>
        Property ListIndex As Integer
        Sub AddItem(ByVal Item As String)
        Event GotFocus()
        Event LostFocus()
        ''' <summary>The selection moved to row ItemIndex (0-based).</summary>
        Event SelChange(ByRef ItemIndex As Integer)
    End Interface

    Public NotInheritable Class ListFactory
        Private Sub New()
        End Sub

        Public Shared Function Create() As IFPList
            Return New VB6FPList()
        End Function
    End Class

    ''' <summary>The list control: a list box whose rows are split into columns at ColumnSeparatorChar.</summary>
    Public Class VB6FPList
        Inherits ListBox
        Implements IFPList, ISupportInitialize
        Implements CodeArchitects.VB6Library.IVB6Component

        Private ReadOnly m_ColWidths As New System.Collections.Generic.SortedDictionary(Of Integer, Integer)
        Private m_Col As Integer
        Private m_Separator As Short = 9

        Public Event ListGotFocus() Implements IFPList.GotFocus
        Public Event ListLostFocus() Implements IFPList.LostFocus
        Public Event SelChange(ByRef ItemIndex As Integer) Implements IFPList.SelChange

        Public Sub New()
            MyBase.New()
            IntegralHeight = False
            UseTabStops = True
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            BeginUpdate()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            EndUpdate()
        End Sub

        Private Property VB6Component_Name As String Implements CodeArchitects.VB6Library.IVB6Component.Name
            Get
                Return Name
            End Get
            Set(ByVal value As String)
                Name = value
            End Set
        End Property

        ''' <summary>Adds a row; its columns are separated by ColumnSeparatorChar.</summary>
        Public Sub AddItem(ByVal Item As String) Implements IFPList.AddItem
            Dim row As String = If(Item, "")
            If m_Separator <> 9 Then row = row.Replace(ChrW(m_Separator), vbTab)
            Items.Add(row)
        End Sub

        Public Property ListIndex As Integer Implements IFPList.ListIndex
            Get
                Return SelectedIndex
            End Get
            Set(ByVal value As Integer)
                SelectedIndex = value
            End Set
        End Property

        Public Property Col As Integer Implements IFPList.Col
            Get
                Return m_Col
            End Get
            Set(ByVal value As Integer)
                m_Col = value
            End Set
        End Property

        ''' <summary>Sets the width of column Col; the columns start at the sums of the widths before them.</summary>
        Public Property ColWidth As Integer Implements IFPList.ColWidth
            Get
                Dim w As Integer
                m_ColWidths.TryGetValue(m_Col, w)
                Return w
            End Get
            Set(ByVal value As Integer)
                m_ColWidths(m_Col) = value
                CustomTabOffsets.Clear()
                Dim x As Integer = 0
                For Each w As Integer In m_ColWidths.Values
                    x += w
                    CustomTabOffsets.Add(x)
                Next
                UseCustomTabOffsets = True
            End Set
        End Property

        Public Property ColumnSeparatorChar As Short Implements IFPList.ColumnSeparatorChar
            Get
                Return m_Separator
            End Get
            Set(ByVal value As Short)
                m_Separator = value
            End Set
        End Property

        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            Dim index As Integer = SelectedIndex
            If index >= 0 Then RaiseEvent SelChange(index)
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            RaiseEvent ListGotFocus()
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e)
            RaiseEvent ListLostFocus()
        End Sub

        ' Members that the list box already has under the same name.
        Private Property FP_Size As Size Implements IFPList.Size
            Get
                Return Size
            End Get
            Set(ByVal value As Size)
                Size = value
            End Set
        End Property

        Private Property FP_Location As Point Implements IFPList.Location
            Get
                Return Location
            End Get
            Set(ByVal value As Point)
                Location = value
            End Set
        End Property

        Private Property FP_TabIndex As Integer Implements IFPList.TabIndex
            Get
                Return TabIndex
            End Get
            Set(ByVal value As Integer)
                TabIndex = value
            End Set
        End Property

        Private Property FP_BackColor As Color Implements IFPList.BackColor
            Get
                Return BackColor
            End Get
            Set(ByVal value As Color)
                BackColor = value
            End Set
        End Property

        Private Property FP_ForeColor As Color Implements IFPList.ForeColor
            Get
                Return ForeColor
            End Get
            Set(ByVal value As Color)
                ForeColor = value
            End Set
        End Property

        Private Property FP_Font As Font Implements IFPList.Font
            Get
                Return Font
            End Get
            Set(ByVal value As Font)
                Font = value
            End Set
        End Property

        ''' <summary>Text of the selected row; setting it selects the row with that text.</summary>
        Private Property FP_Text As String Implements IFPList.Text
            Get
                Return Text
            End Get
            Set(ByVal value As String)
                Text = value
            End Set
        End Property

        Private ReadOnly Property FP_Width As Integer Implements IFPList.Width
            Get
                Return Width
            End Get
        End Property

        Private Property FP_Sorted As FPListSorted Implements IFPList.Sorted
            Get
                Return If(Sorted, FPListSorted.Ascending, FPListSorted.None)
            End Get
            Set(ByVal value As FPListSorted)
                Sorted = (value <> FPListSorted.None)
            End Set
        End Property

        Private Property FP_BorderStyle As FPListBorderStyle Implements IFPList.BorderStyle
            Get
                Return If(BorderStyle = System.Windows.Forms.BorderStyle.None, FPListBorderStyle.None, FPListBorderStyle.FixedSingle)
            End Get
            Set(ByVal value As FPListBorderStyle)
                BorderStyle = If(value = FPListBorderStyle.None, System.Windows.Forms.BorderStyle.None, System.Windows.Forms.BorderStyle.FixedSingle)
            End Set
        End Property

        Private Property FP_ScrollBarH As FPListScrollBar Implements IFPList.ScrollBarH
            Get
                Return If(HorizontalScrollbar, FPListScrollBar.Automatic, FPListScrollBar.None)
            End Get
            Set(ByVal value As FPListScrollBar)
                HorizontalScrollbar = (value <> FPListScrollBar.None)
            End Set
        End Property

        ' Look and behaviour settings of the original control that this list box keeps but does not use.
        Public Property Columns As Short Implements IFPList.Columns
        Public Property SelDrawFocusRect As Boolean Implements IFPList.SelDrawFocusRect
        Public Property ColumnSearch As Short Implements IFPList.ColumnSearch
        Public Property ColumnWidthScale As Integer Implements IFPList.ColumnWidthScale
        Public Property RowHeight As Integer Implements IFPList.RowHeight
        Public Property MultiSelect As FPListMultiSelect Implements IFPList.MultiSelect
        Public Property WrapList As Boolean Implements IFPList.WrapList
        Public Property WrapWidth As Integer Implements IFPList.WrapWidth
        Public Property SelMax As Integer Implements IFPList.SelMax
        Public Property AutoSearch As FPListAutoSearch Implements IFPList.AutoSearch
        Public Property SearchMethod As FPListSearchMethod Implements IFPList.SearchMethod
        Public Property VirtualMode As Boolean Implements IFPList.VirtualMode
        Public Property VRowCount As Integer Implements IFPList.VRowCount
        Public Property DataSync As FPListDataSync Implements IFPList.DataSync
        Public Property ThreeDInsideStyle As FPList3DInsideStyle Implements IFPList.ThreeDInsideStyle
        Public Property ThreeDInsideHighlightColor As Color Implements IFPList.ThreeDInsideHighlightColor
        Public Property ThreeDInsideShadowColor As Color Implements IFPList.ThreeDInsideShadowColor
        Public Property ThreeDInsideWidth As Short Implements IFPList.ThreeDInsideWidth
        Public Property ThreeDOutsideStyle As FPList3DOutsideStyle Implements IFPList.ThreeDOutsideStyle
        Public Property ThreeDOutsideHighlightColor As Color Implements IFPList.ThreeDOutsideHighlightColor
        Public Property ThreeDOutsideShadowColor As Color Implements IFPList.ThreeDOutsideShadowColor
        Public Property ThreeDOutsideWidth As Short Implements IFPList.ThreeDOutsideWidth
        Public Property ThreeDFrameWidth As Short Implements IFPList.ThreeDFrameWidth
        Public Property BorderColor As Color Implements IFPList.BorderColor
        Public Property BorderWidth As Short Implements IFPList.BorderWidth
        Public Property ThreeDOnFocusInvert As Boolean Implements IFPList.ThreeDOnFocusInvert
        Public Property ThreeDFrameColor As Color Implements IFPList.ThreeDFrameColor
        Public Property Appearance As Short Implements IFPList.Appearance
        Public Property BorderDropShadow As Short Implements IFPList.BorderDropShadow
        Public Property BorderDropShadowColor As Color Implements IFPList.BorderDropShadowColor
        Public Property BorderDropShadowWidth As Short Implements IFPList.BorderDropShadowWidth
        Public Property ScrollHScale As Integer Implements IFPList.ScrollHScale
        Public Property ScrollHInc As Short Implements IFPList.ScrollHInc
        Public Property ColsFrozen As Short Implements IFPList.ColsFrozen
        Public Property ScrollBarV As FPListScrollBar Implements IFPList.ScrollBarV
        Public Property NoIntegralHeight As Boolean Implements IFPList.NoIntegralHeight
        Public Property HighestPrecedence As Short Implements IFPList.HighestPrecedence
        Public Property AllowColResize As FPListColResize Implements IFPList.AllowColResize
        Public Property AllowColDragDrop As FPListColDragDrop Implements IFPList.AllowColDragDrop
        Public Property [ReadOnly] As Boolean Implements IFPList.ReadOnly
        Public Property VScrollSpecial As Boolean Implements IFPList.VScrollSpecial
        Public Property VScrollSpecialType As Short Implements IFPList.VScrollSpecialType
        Public Property EnableKeyEvents As Boolean Implements IFPList.EnableKeyEvents
        Public Property EnableTopChangeEvent As Boolean Implements IFPList.EnableTopChangeEvent
        Public Property DataAutoHeadings As Boolean Implements IFPList.DataAutoHeadings
        Public Property DataAutoSizeCols As FPListDataAutoSizeCols Implements IFPList.DataAutoSizeCols
        Public Property SearchIgnoreCase As Boolean Implements IFPList.SearchIgnoreCase
        Public Property ColumnEdit As Short Implements IFPList.ColumnEdit
        Public Property ColumnBound As Short Implements IFPList.ColumnBound
        Public Property Style As Short Implements IFPList.Style
        Public Property MaxDrop As Short Implements IFPList.MaxDrop
        Public Property ListWidth As Integer Implements IFPList.ListWidth
        Public Property EditHeight As Integer Implements IFPList.EditHeight
        Public Property GrayAreaColor As Color Implements IFPList.GrayAreaColor
        Public Property ListLeftOffset As Integer Implements IFPList.ListLeftOffset
        Public Property ComboGap As Short Implements IFPList.ComboGap
        Public Property MaxEditLen As Short Implements IFPList.MaxEditLen
        Public Property VirtualPageSize As Integer Implements IFPList.VirtualPageSize
        Public Property VirtualPagesAhead As Integer Implements IFPList.VirtualPagesAhead
        Public Property ExtendCol As FPListExtendCol Implements IFPList.ExtendCol
        Public Property ColumnLevels As Short Implements IFPList.ColumnLevels
        Public Property ListGrayAreaColor As Color Implements IFPList.ListGrayAreaColor
        Public Property GroupHeaderHeight As Integer Implements IFPList.GroupHeaderHeight
        Public Property GroupHeaderShow As Boolean Implements IFPList.GroupHeaderShow
        Public Property AllowGrpResize As FPListColResize Implements IFPList.AllowGrpResize
        Public Property AllowGrpDragDrop As FPListColDragDrop Implements IFPList.AllowGrpDragDrop
        Public Property MergeAdjustView As Boolean Implements IFPList.MergeAdjustView
        Public Property ColumnHeaderShow As Boolean Implements IFPList.ColumnHeaderShow
        Public Property ColumnHeaderHeight As Integer Implements IFPList.ColumnHeaderHeight
        Public Property GrpsFrozen As Short Implements IFPList.GrpsFrozen
        Public Property BorderGrayAreaColor As Color Implements IFPList.BorderGrayAreaColor
        Public Property ExtendRow As FPListExtendRow Implements IFPList.ExtendRow
    End Class
End Namespace
