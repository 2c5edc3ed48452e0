' Fixed-layout structure for native interop: two 16-bit version words, inline 256-byte and
' 129-byte buffers, two 16-bit counts and a 32-bit value.
Option Strict Off
Option Explicit On

Imports CodeArchitects.VB6Library
Public Structure tgAPI_WSA_DATA
	Implements ICloneable
	Dim iVersion As Short
	Dim iHighVersion As Short
	<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=256, ArraySubType:=System.Runtime.InteropServices.UnmanagedType.U1)> Dim xDescription() As Byte
	<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=129, ArraySubType:=System.Runtime.InteropServices.UnmanagedType.U1)> Dim xSystemStatus() As Byte
	Dim iMaxSockets As Short
	Dim iMaxUdpDg As Short
	Dim lVendorInfo As Integer
	''' <summary>
	''' The argument is ignored; it only gives the structure a constructor that sizes the buffers.
	''' </summary>
	Public Sub New(ByVal dummyArg As Boolean)
		InitializeUDT()
	End Sub
	''' <summary>
	''' Upper bounds 255 and 128 give the element counts SizeConst expects; the arrays are Nothing
	''' until this runs.
	''' </summary>
	Public Sub InitializeUDT()
		ReDim xDescription(255)
		ReDim xSystemStatus(128)
	End Sub
	''' <summary>
	''' Assigning Me copies the array references, so both buffers are copied again to keep the clone
	''' independent.
	''' </summary>
	Public Function Clone() As tgAPI_WSA_DATA
		Clone = Me
		Clone.xDescription = CloneArray6(xDescription)
		Clone.xSystemStatus = CloneArray6(xSystemStatus)
	End Function
	Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
		Return Clone()
	End Function
End Structure
