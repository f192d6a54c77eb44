' Stand-in for mshtml's HTMLDocument interface, written from its callers: the targets' log events only pass it on.
Namespace mshtml

    ''' <summary>The HTML document interface the targets' log events pass on.</summary>
    Public Interface HTMLDocument
    End Interface

End Namespace
