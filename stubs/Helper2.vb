' Stand-in for the web application's library Fennoren.Web.Help2.
Namespace Fennoren.Web.Help2
    Public Class Helper2
        ''' <summary>The text wrapped into lines of at most width characters, broken at spaces where it can.</summary>
        Public Shared Function splitPaymentStr(text As String, width As Integer) As String
            Dim lines As New List(Of String)
            Dim rest As String = text.Trim()
            Do While rest.Length > width
                Dim cut As Integer = rest.LastIndexOf(" "c, width)
                If cut <= 0 Then cut = width
                lines.Add(rest.Substring(0, cut).TrimEnd())
                rest = rest.Substring(cut).TrimStart()
            Loop
            lines.Add(rest)
            Return String.Join(Environment.NewLine, lines)
        End Function
    End Class
End Namespace
