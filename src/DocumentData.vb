Friend Class DocumentData
    ''' <summary>
    ''' How a field value is plotted; each value is the FieldValueThingActive store it shows.
    ''' </summary>
    Public Enum ZonePlotTypeEnumerated
        ContourPlot = FieldValueThingActive.ActiveNode
        ContourPlotElementValue = FieldValueThingActive.ActiveElement
        GaussPoints = FieldValueThingActive.ActiveGaussPoints
    End Enum
End Class
