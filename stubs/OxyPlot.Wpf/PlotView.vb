' Stand-in for the chart control of OxyPlot.Wpf, a renderer that is not served here: a PlotView
' with a bindable Model (an OxyPlot.Core PlotModel) that draws nothing. The real package drops in
' unchanged in its place.
Public Class PlotView
    Inherits System.Windows.Controls.Control

    Public Shared ReadOnly ModelProperty As System.Windows.DependencyProperty =
        System.Windows.DependencyProperty.Register("Model", GetType(Global.OxyPlot.PlotModel), GetType(PlotView))

    Public Property Model As Global.OxyPlot.PlotModel
        Get
            Return CType(GetValue(ModelProperty), Global.OxyPlot.PlotModel)
        End Get
        Set(value As Global.OxyPlot.PlotModel)
            SetValue(ModelProperty, value)
        End Set
    End Property
End Class
