' Stand-in for mshtml's IHTMLElement. FOXDiag only passes it through its AddElemTraceItem events;
' no member of it is called in the files yet.
Namespace mshtml

    Public Interface IHTMLElement
    End Interface

End Namespace
