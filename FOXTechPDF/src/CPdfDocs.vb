Imports FOXCollection

''' <summary>
''' The PDF documents that the PDF connections of a project are matched with.
''' </summary>
Public Class CPdfDocs
    Inherits CGeneric_Collection
End Class
