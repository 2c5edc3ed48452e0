''' <summary>
''' A value-type record for a named scheme with marquee settings and an array of entries. Clone
''' replaces oEntries with the array CloneArray6 returns, because plain structure assignment would
''' leave both values sharing one array reference.
''' </summary>
Public Structure CDD_SCHEME_T
  Implements System.ICloneable
Dim sName As String
Dim sDescription As String
Dim sType As String
Dim sProf As String
Dim lMarqueeStyle As Integer
Dim lMarqueeDelay As Integer
Dim lMarqueeScrollAmount As Integer
Dim sMarqueeFontName As String
Dim lEntryCnt As Integer
Dim oEntries() As CDD_SCHEME_ENTRY_T

Public Function Clone() As CDD_SCHEME_T
  Dim Results As CDD_SCHEME_T = Me
  Results.oEntries = CodeArchitects.VB6Library.VB6Support.CloneArray6(Of CDD_SCHEME_ENTRY_T)(oEntries, False)
  Return Results
End Function

Private Function System_ICloneable_Clone() As Object Implements System.ICloneable.Clone
  Return Clone()
End Function
End Structure
