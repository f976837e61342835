Imports System.Text.RegularExpressions

Namespace VisioHandle
    ''' <summary>
    ''' Reads the "/key=value" pairs of a marker event's context string, e.g.
    ''' "/sid=Solrivel.FlowchartConverter /cmd=ShowConvertLog", and tells whether it is meant for
    ''' this add-in.
    ''' </summary>
    Friend Class ResolutionAddinCommand
        Private mValues As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' The sid value that marks a command for this add-in.
        ''' </summary>
        Public Property SolutionID As String

        ''' <summary>
        ''' Replaces the stored pairs with those of contextString. True only when its sid equals
        ''' SolutionID.
        ''' </summary>
        Public Function SetCommandString(ByVal contextString As String) As Boolean
            mValues.Clear()
            If contextString Is Nothing Then Return False
            For Each pair As Match In Regex.Matches(contextString, "/([^=\s/]+)=([^/]*)")
                mValues(pair.Groups(1).Value) = pair.Groups(2).Value.Trim()
            Next
            Dim sid As String = GetValue("sid")
            Return sid IsNot Nothing AndAlso String.Equals(sid, Me.SolutionID)
        End Function

        ''' <summary>
        ''' The value stored for the key (any case), or Nothing.
        ''' </summary>
        Public Function GetValue(ByVal key As String) As String
            Dim value As String = Nothing
            mValues.TryGetValue(key, value)
            Return value
        End Function
    End Class
End Namespace
