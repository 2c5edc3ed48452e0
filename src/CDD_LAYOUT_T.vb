' A value-type record for a screen layout: overall size, the receipt, totals and marquee regions
' with their fonts and scroll settings, and three image areas whose positions sit in four parallel
' arrays marshalled as inline 4-byte integer arrays. Structure assignment copies the array
' references, not the arrays, so Clone reassigns each one from CloneArray6. The arrays start as
' Nothing and are only allocated by InitializeUDT, which the Boolean constructor calls.
Imports System.Runtime.InteropServices

Public Structure CDD_LAYOUT_T
  Implements System.ICloneable
Dim sDescription As String
Dim lLayoutWidth As Integer
Dim lLayoutHeight As Integer
Dim lImageAreaCnt As Integer
Dim lReceiptTop As Integer
Dim lReceiptLeft As Integer
Dim lReceiptWidth As Integer
Dim lReceiptHeight As Integer
Dim sReceiptFontName As String
Dim lReceiptFontSize As Integer
Dim lTotalsTop As Integer
Dim lTotalsLeft As Integer
Dim lTotalsWidth As Integer
Dim lTotalsHeight As Integer
Dim sTotalsFontName As String
Dim lTotalsFontSize As Integer
Dim lMarqueeTop As Integer
Dim lMarqueeLeft As Integer
Dim lMarqueeWidth As Integer
Dim lMarqueeHeight As Integer
Dim sMarqueeFontName As String
Dim lMarqueeFontSize As Integer
Dim lMarqueeStyle As Integer
Dim lMarqueeDelay As Integer
Dim lMarqueeScrollAmount As Integer
''' <summary>
''' SizeConst 3 fixes the marshalled length, and InitializeUDT's ReDim (2) gives indexes 0 to 2,
''' three elements, so the two must change together.
''' </summary>
<MarshalAs(UnmanagedType.ByValArray, SizeConst:=3, ArraySubType:=UnmanagedType.I4)> Dim lImageTop() As Integer
<MarshalAs(UnmanagedType.ByValArray, SizeConst:=3, ArraySubType:=UnmanagedType.I4)> Dim lImageLeft() As Integer
<MarshalAs(UnmanagedType.ByValArray, SizeConst:=3, ArraySubType:=UnmanagedType.I4)> Dim lImageWidth() As Integer
<MarshalAs(UnmanagedType.ByValArray, SizeConst:=3, ArraySubType:=UnmanagedType.I4)> Dim lImageHeight() As Integer
Dim dmAspectRation As Double

''' <summary>
''' The argument is ignored. A Visual Basic structure cannot declare a parameterless constructor, so
''' this overload is how a new value gets its arrays allocated; a default-constructed value leaves
''' them Nothing.
''' </summary>
Public Sub New(dummyArg As Boolean)
  InitializeUDT()
End Sub

''' <summary>
''' ReDim without Preserve discards the contents, so calling this on a filled layout resets every
''' image position and size to zero.
''' </summary>
Public Sub InitializeUDT()
  ReDim lImageTop(2)
  ReDim lImageLeft(2)
  ReDim lImageWidth(2)
  ReDim lImageHeight(2)
End Sub

Public Function Clone() As CDD_LAYOUT_T
  ' From here until the arrays are reassigned, Results and Me share the same four image arrays;
  ' the scalar and string fields are already separate.
  Dim Results As CDD_LAYOUT_T = Me
  Results.lImageTop = CodeArchitects.VB6Library.VB6Support.CloneArray6(Of Integer)(lImageTop, False)
  Results.lImageLeft = CodeArchitects.VB6Library.VB6Support.CloneArray6(Of Integer)(lImageLeft, False)
  Results.lImageWidth = CodeArchitects.VB6Library.VB6Support.CloneArray6(Of Integer)(lImageWidth, False)
  Results.lImageHeight = CodeArchitects.VB6Library.VB6Support.CloneArray6(Of Integer)(lImageHeight, False)
  Return Results
End Function

''' <summary>
''' The ICloneable entry point returns the typed Clone boxed as Object, so both routes give the same
''' result.
''' </summary>
Private Function System_ICloneable_Clone() As Object Implements System.ICloneable.Clone
  Return Clone()
End Function
End Structure
