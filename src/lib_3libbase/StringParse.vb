Option Explicit On

Namespace Global.lib_3libbase

    ''' <summary>
    ''' Splits a string into 1-based segments on a separator ("|" unless set) and joins them back.
    ''' The string is split on first read, so the flags may be set before or after sFullString.
    ''' Reading past the last segment gives "" (0, False). bTrimSegments (default True) trims blanks
    ''' around each segment; bTrimNullSegments (default True) drops empty segments at the end;
    ''' bRemoveNullSegments (default False) drops every empty segment.
    ''' </summary>
    Public Class StringParse
        ''' <summary>
        ''' Separator used both to split a plain string and to join the segments when sFullString is
        ''' read, so text set with sFullStringCSV comes back joined with this separator rather than
        ''' with commas.
        ''' </summary>
        Private msSeparator As String = "|"
        Private msFull As String = ""
        ''' <summary>
        ''' Chooses SplitCsv instead of SplitPlain when Segs rebuilds the segment list.
        ''' </summary>
        Private mbCsv As Boolean
        ''' <summary>
        ''' Cached segment list. Nothing means it is stale, and Segs rebuilds it from msFull on the
        ''' next read.
        ''' </summary>
        Private moSegs As List(Of String)
        ''' <summary>
        ''' Set once AddSegment, SetSegment, DeleteSegment or Clear changes the list. msFull is not
        ''' updated by these edits, so rebuilding the list from msFull would lose them.
        ''' </summary>
        Private mbEdited As Boolean
        Private mbTrimSegments As Boolean = True
        Private mbTrimNullSegments As Boolean = True
        Private mbRemoveNullSegments As Boolean

        ''' <summary>
        ''' Called by the separator and flag setters. It drops the cache only while nothing has been
        ''' edited, so a flag changed after an edit does not apply to the edited list.
        ''' </summary>
        Private Sub Reparse()
            If Not mbEdited Then moSegs = Nothing
        End Sub

        ''' <summary>
        ''' Builds the list in a fixed order: split, trim, drop empty segments, drop trailing empty
        ''' segments. With the defaults, " a | |b| |" splits to " a "," ","b"," ","", trims to
        ''' "a","","b","","", and ends as "a","","b" (count 3). With bRemoveNullSegments it ends as
        ''' "a","b".
        ''' </summary>
        Private Function Segs() As List(Of String)
            If moSegs IsNot Nothing Then Return moSegs
            Dim oParts As List(Of String) = If(mbCsv, SplitCsv(msFull), SplitPlain(msFull, msSeparator))
            Dim oSegs As New List(Of String)
            For Each s As String In oParts
                If mbTrimSegments Then s = s.Trim()
                ' Emptiness is tested after trimming, so when trimming is on a blank-only segment
                ' counts as empty.
                If mbRemoveNullSegments AndAlso s.Length = 0 Then Continue For
                oSegs.Add(s)
            Next
            If mbTrimNullSegments Then
                While oSegs.Count > 0 AndAlso oSegs(oSegs.Count - 1).Length = 0
                    oSegs.RemoveAt(oSegs.Count - 1)
                End While
            End If
            moSegs = oSegs
            Return moSegs
        End Function

        Private Shared Function SplitPlain(ByVal s As String, ByVal sSep As String) As List(Of String)
            ' An empty string gives no segments at all, not one empty segment.
            If String.IsNullOrEmpty(s) Then Return New List(Of String)
            ' With no separator the whole string is a single segment.
            If String.IsNullOrEmpty(sSep) Then Return New List(Of String) From {s}
            ' Empty pieces are kept so that positions stay aligned; Segs applies the flags that
            ' remove them.
            Return New List(Of String)(s.Split(New String() {sSep}, StringSplitOptions.None))
        End Function

        ''' <summary>Comma-separated fields; a field in double quotes may hold commas, "" stands for one quote.</summary>
        Private Shared Function SplitCsv(ByVal s As String) As List(Of String)
            ' Character-by-character state machine; bQuoted tells whether a comma or a quote is
            ' text or structure.
            Dim oFields As New List(Of String)
            If String.IsNullOrEmpty(s) Then Return oFields
            Dim sb As New Text.StringBuilder
            Dim bQuoted As Boolean = False
            Dim i As Integer = 0
            While i < s.Length
                Dim c As Char = s(i)
                If bQuoted Then
                    If c = """"c Then
                        If i + 1 < s.Length AndAlso s(i + 1) = """"c Then
                            ' A doubled quote inside a quoted field adds one quote and skips the
                            ' second one.
                            sb.Append(""""c) : i += 1
                        Else
                            ' A closing quote only leaves quoted mode, so any text after it joins
                            ' the same field: "ab"c gives abc.
                            bQuoted = False
                        End If
                    Else
                        sb.Append(c)
                    End If
                ElseIf c = """"c Then
                    bQuoted = True
                ElseIf c = ","c Then
                    ' A comma outside quotes ends the field, and setting Length to 0 empties the
                    ' builder for the next field.
                    oFields.Add(sb.ToString()) : sb.Length = 0
                Else
                    sb.Append(c)
                End If
                i += 1
            End While
            ' The last field is always added. So "a," gives "a" and "", and an unclosed quote
            ' takes the rest of the string into the last field. Example: x,"y,z","""" gives x,
            ' then y,z, then a single quote character.
            oFields.Add(sb.ToString())
            Return oFields
        End Function

        ''' <summary>The whole string: set it to parse, read it to get the segments joined with the separator.</summary>
        Public Property sFullString() As String
            Get
                Return String.Join(msSeparator, Segs().ToArray())
            End Get
            Set(ByVal value As String)
                ' Setting the string clears any edits and the cache; the text is parsed on the
                ' first read.
                msFull = If(value, "")
                mbCsv = False
                mbEdited = False
                moSegs = Nothing
            End Set
        End Property

        ''' <summary>Sets the string as one CSV record.</summary>
        Public WriteOnly Property sFullStringCSV() As String
            Set(ByVal value As String)
                msFull = If(value, "")
                mbCsv = True
                mbEdited = False
                moSegs = Nothing
            End Set
        End Property

        Public Property sSeparator() As String
            Get
                Return msSeparator
            End Get
            Set(ByVal value As String)
                ' A null separator is stored as "". SplitPlain then keeps the whole string as one
                ' segment, and reading sFullString joins the segments with nothing between them.
                msSeparator = If(value, "")
                Reparse()
            End Set
        End Property

        Public Property bTrimSegments() As Boolean
            Get
                Return mbTrimSegments
            End Get
            Set(ByVal value As Boolean)
                mbTrimSegments = value
                Reparse()
            End Set
        End Property

        Public Property bTrimNullSegments() As Boolean
            Get
                Return mbTrimNullSegments
            End Get
            Set(ByVal value As Boolean)
                mbTrimNullSegments = value
                Reparse()
            End Set
        End Property

        Public Property bRemoveNullSegments() As Boolean
            Get
                Return mbRemoveNullSegments
            End Get
            Set(ByVal value As Boolean)
                mbRemoveNullSegments = value
                Reparse()
            End Set
        End Property

        Public ReadOnly Property lCount() As Integer
            Get
                Return Segs().Count
            End Get
        End Property

        Public Function sGetSegment(ByVal lIndex As Integer) As String
            Dim o As List(Of String) = Segs()
            ' Segments are numbered from 1. An index of 0, a negative index or one past the end
            ' gives "".
            If lIndex < 1 OrElse lIndex > o.Count Then Return ""
            Return o(lIndex - 1)
        End Function

        Public Function lGetSegment(ByVal lIndex As Integer) As Integer
            ' Reads the segment through lCOMclng: "12.5" gives 12 (rounded to even) and text that
            ' is not a number gives 0.
            Return clsBaseCOM.lCOMclng(sGetSegment(lIndex))
        End Function

        Public Function bGetSegment(ByVal lIndex As Integer) As Boolean
            Return clsBaseCOM.bCOMcbool(sGetSegment(lIndex))
        End Function

        Public Sub AddSegment(ByVal sValue As String)
            ' Appends to the cached list without trimming it. Setting mbEdited keeps the value
            ' when a flag changes later.
            Segs().Add(If(sValue, ""))
            mbEdited = True
        End Sub

        ''' <summary>Replaces segment lIndex, adding empty segments first when the string is shorter.</summary>
        Public Sub SetSegment(ByVal lIndex As Integer, ByVal sValue As String)
            If lIndex < 1 Then Return
            Dim o As List(Of String) = Segs()
            ' Pads with empty segments: with segments a and b, SetSegment(5, "x") reads back as
            ' "a|b|||x".
            While o.Count < lIndex
                o.Add("")
            End While
            o(lIndex - 1) = If(sValue, "")
            mbEdited = True
        End Sub

        Public Sub DeleteSegment(ByVal lIndex As Integer)
            Dim o As List(Of String) = Segs()
            If lIndex < 1 OrElse lIndex > o.Count Then Return
            o.RemoveAt(lIndex - 1)
            mbEdited = True
        End Sub

        Public Sub Clear()
            msFull = ""
            mbCsv = False
            ' An empty list marked as edited, so a later flag change does not rebuild the list
            ' from msFull.
            moSegs = New List(Of String)
            mbEdited = True
        End Sub
    End Class

End Namespace
