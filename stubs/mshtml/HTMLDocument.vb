Namespace mshtml

    ''' <summary>The HTML document interface the targets' log events pass on.</summary>
    Public Interface HTMLDocument
    End Interface

End Namespace
