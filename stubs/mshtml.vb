' Stand-in declarations of the members of the mshtml interop assembly that FrmHelpDesk calls, so
' that it builds. Mono has no mshtml: WebBrowser.Document.DomDocument always throws there, and
' nothing implements these.
Namespace Global.mshtml

    Public Interface IHTMLElementCollection
        Inherits IEnumerable
        ReadOnly Property length() As Integer
        Function item(Optional ByVal name As Object = Nothing, Optional ByVal index As Object = Nothing) As Object
    End Interface

    Public Interface HTMLDocument
        Function getElementsByTagName(ByVal v As String) As IHTMLElementCollection
    End Interface

    Public Interface HTMLTable
        Function getElementsByTagName(ByVal v As String) As IHTMLElementCollection
        Property innerHTML() As String
    End Interface

    Public Interface HTMLTableRow
        Function getElementsByTagName(ByVal v As String) As IHTMLElementCollection
        Function removeChild(ByVal oldChild As Object) As Object
    End Interface

End Namespace
