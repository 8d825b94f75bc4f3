' Stand-in for the chart controls of OxyPlot.Wpf, a renderer that is not served here: a PlotView
' with a bindable Model (an OxyPlot.Core PlotModel), and a Plot whose content is its Series of
' LineSeries (each an ItemsControl, so its ItemsSource binds). They draw nothing. The real package
' drops in unchanged in their place.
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

<System.Windows.Markup.ContentProperty("Series")>
Public Class Plot
    Inherits System.Windows.Controls.Control

    Public ReadOnly Property Series As New System.Collections.ObjectModel.ObservableCollection(Of LineSeries)
End Class

Public Class LineSeries
    Inherits System.Windows.Controls.ItemsControl
End Class
