' Tracks how much vertical space is used on one PDF page, counted in fixed-height units, together
' with the engine page it describes. UsedUnits and UnitsLeft read and write the same counter, so
' together they always total MaxUnits.
Imports FOXPDFEngine
Imports FOXPDFEngine.Pdf
Public Class CReportPage

    Private Const mintMargins As Integer = 30 'in points
    Private Const mintUnitHeight As Integer = 4
    Private Const mintUnitsReservedForFooter As Integer = 4 'in UnitHeight
    Private mintUsedUnits As Integer
    Private mobjPDFPage As FOXPDFEngine.Pdf.PdfPage

    Public Shared ReadOnly Property MaxUnits As Integer
        Get
            Return 176 'A4 300 dpi
        End Get
    End Property

    Public Shared ReadOnly Property UnitHeight As Integer
        Get
            Return mintUnitHeight
        End Get
    End Property

    Public ReadOnly Property Margins As Integer
        Get
            Return mintMargins
        End Get
    End Property

    ''' <summary>
    ''' No range check is made, so a value above MaxUnits makes UnitsLeft negative.
    ''' </summary>
    Public Property UsedUnits As Integer
        Get
            Return mintUsedUnits
        End Get
        Set(value As Integer)
            mintUsedUnits = value
        End Set
    End Property

    Public Property PDFPage As FOXPDFEngine.Pdf.PdfPage
        Get
            Return mobjPDFPage
        End Get
        Set(value As FOXPDFEngine.Pdf.PdfPage)
            mobjPDFPage = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this rewrites the used count; for example, 26 stores 176 - 26 = 150 used units.
    ''' </summary>
    Public Property UnitsLeft As Integer
        Get
            Return MaxUnits - mintUsedUnits
        End Get
        Set(value As Integer)
            mintUsedUnits = MaxUnits - value
        End Set
    End Property

End Class
